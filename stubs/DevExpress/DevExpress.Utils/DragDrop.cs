// Stand-in for DevExpress DevExpress.Utils.Behaviors and DevExpress.Utils.DragDrop (drag-and-drop behaviour attached to controls or views).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils.Behaviors
{
    /// <summary>Something a BehaviorManager attaches to a control or view.</summary>
    public abstract class Behavior
    {
        public object Target { get; private set; }
        internal void AttachTo(object target) { Target = target; OnAttach(); }
        internal void DetachFrom() { OnDetach(); Target = null; }
        protected abstract void OnAttach();
        protected virtual void OnDetach() { }
    }

    /// <summary>Holds the behaviours of controls and views; SetBehaviors attaches them.</summary>
    public class BehaviorManager : Component, ISupportInitialize
    {
        readonly Dictionary<object, Behavior[]> map = new Dictionary<object, Behavior[]>();
        public BehaviorManager() { }
        public BehaviorManager(IContainer container) { container?.Add(this); }
        public void SetBehaviors(object target, Behavior[] behaviors)
        {
            if (map.TryGetValue(target, out var old)) foreach (var b in old) b.DetachFrom();
            map[target] = behaviors ?? new Behavior[0];
            foreach (var b in map[target]) b.AttachTo(target);
        }
        public Behavior[] GetBehaviors(object target) => map.TryGetValue(target, out var b) ? b : new Behavior[0];
        public void BeginInit() { }
        public void EndInit() { }
        protected override void Dispose(bool disposing) { if (disposing) { foreach (var bs in map.Values) foreach (var b in bs) b.DetachFrom(); map.Clear(); } base.Dispose(disposing); }
    }
}

namespace DevExpress.Utils.DragDrop
{
    public enum InsertType { None, Before, After, AsChild }
    [Flags] public enum DragDropActions { None = 0, Copy = 1, Move = 2, Link = 4, All = 7 }

    public class DXDefaultEventArgs : EventArgs { public bool Handled { get; set; } public bool Default { get; set; } = true; }

    public class DXDragEventArgs : DXDefaultEventArgs
    {
        public object Data { get; set; }
        public object Source { get; set; }
        public object Target { get; set; }
        public DragDropActions Action { get; set; }
        public Point Location { get; set; }
        public int KeyState { get; set; }
        public T GetData<T>() where T : class => Data as T;
    }
    public class DragOverEventArgsBase : DXDragEventArgs
    {
        public InsertType InsertType { get; set; }
        public object InsertIndicatorLocation { get; set; }
        public Cursor Cursor { get; set; }
    }
    public class DragOverEventArgs : DragOverEventArgsBase { }
    public class DragDropEventArgs : DragOverEventArgsBase { }
    public class DragEnterEventArgs : DXDragEventArgs { }
    public class DragLeaveEventArgs : DXDragEventArgs { }
    public class StartDragEventArgs : DXDragEventArgs { public bool Cancel { get; set; } }
    public class EndDragEventArgs : DXDragEventArgs { }

    /// <summary>The events of a drag-and-drop behaviour; the source that carries out the drag raises them.</summary>
    public class DragDropEvents : Component
    {
        public DragDropEvents() { }
        public DragDropEvents(IContainer container) { container?.Add(this); }
        public event EventHandler<DragOverEventArgs> DragOver;
        public event EventHandler<DragDropEventArgs> DragDrop;
        public event EventHandler<DragEnterEventArgs> DragEnter;
        public event EventHandler<DragLeaveEventArgs> DragLeave;
        public event EventHandler<StartDragEventArgs> BeginDragDrop;
        public event EventHandler<EndDragEventArgs> EndDragDrop;
        public void RaiseDragOver(object sender, DragOverEventArgs e) => DragOver?.Invoke(sender, e);
        public void RaiseDragDrop(object sender, DragDropEventArgs e) => DragDrop?.Invoke(sender, e);
        public void RaiseDragEnter(object sender, DragEnterEventArgs e) => DragEnter?.Invoke(sender, e);
        public void RaiseDragLeave(object sender, DragLeaveEventArgs e) => DragLeave?.Invoke(sender, e);
        public void RaiseBeginDragDrop(object sender, StartDragEventArgs e) => BeginDragDrop?.Invoke(sender, e);
        public void RaiseEndDragDrop(object sender, EndDragEventArgs e) => EndDragDrop?.Invoke(sender, e);
    }

    /// <summary>What carries out dragging for one kind of target (a grid view source implements this).</summary>
    public interface IDragDropSource
    {
        void Attach(DragDropBehavior behavior);
        void Detach();
    }

    /// <summary>Drag-and-drop of a control or view: the source type given to Create carries out the drag and raises the events.</summary>
    public class DragDropBehavior : Behaviors.Behavior
    {
        IDragDropSource source;
        DragDropBehavior(Type sourceType, bool previewVisible, bool insertIndicatorVisible, bool allowDrop, bool allowDrag, DragDropEvents events)
        { SourceType = sourceType; PreviewVisible = previewVisible; InsertIndicatorVisible = insertIndicatorVisible; AllowDrop = allowDrop; AllowDrag = allowDrag; Events = events ?? new DragDropEvents(); }
        public static DragDropBehavior Create(Type sourceType, bool previewVisible, bool insertIndicatorVisible, bool allowDrop, bool allowDrag, DragDropEvents events)
            => new DragDropBehavior(sourceType, previewVisible, insertIndicatorVisible, allowDrop, allowDrag, events);
        public static DragDropBehavior Create(Type sourceType, bool previewVisible, bool insertIndicatorVisible, bool allowDrop, DragDropEvents events)
            => new DragDropBehavior(sourceType, previewVisible, insertIndicatorVisible, allowDrop, true, events);
        public Type SourceType { get; }
        public bool PreviewVisible { get; set; }
        public bool InsertIndicatorVisible { get; set; }
        public bool AllowDrop { get; set; }
        public bool AllowDrag { get; set; }
        public DragDropEvents Events { get; }
        protected override void OnAttach()
        {
            source = (IDragDropSource)Activator.CreateInstance(SourceType, Target);
            source.Attach(this);
        }
        protected override void OnDetach() { source?.Detach(); source = null; }
    }
}
