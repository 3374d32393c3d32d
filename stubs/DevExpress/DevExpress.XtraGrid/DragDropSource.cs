// Stand-in for DevExpress DevExpress.XtraGrid.Extensions.ColumnViewDragDropSource (drags the selected rows of a grid view and raises the behaviour's events).
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.Utils.DragDrop;
using DevExpress.XtraGrid.Views.Base;

namespace DevExpress.XtraGrid.Extensions
{
    /// <summary>Carries out a DragDropBehavior on a column view through the grid control's WinForms drag and drop.</summary>
    public class ColumnViewDragDropSource : IDragDropSource
    {
        readonly ColumnView view;
        DragDropBehavior behavior;
        GridControl grid;
        Point down = Point.Empty;

        public ColumnViewDragDropSource(object view) { this.view = (ColumnView)view; }

        public void Attach(DragDropBehavior b)
        {
            behavior = b; grid = view.GridControl;
            if (grid == null) return;
            grid.AllowDrop = b.AllowDrop;
            grid.MouseDown += OnMouseDown; grid.MouseMove += OnMouseMove; grid.DragOver += OnDragOver; grid.DragDrop += OnDragDrop;
        }

        public void Detach()
        {
            if (grid == null) return;
            grid.MouseDown -= OnMouseDown; grid.MouseMove -= OnMouseMove; grid.DragOver -= OnDragOver; grid.DragDrop -= OnDragDrop;
            grid = null;
        }

        void OnMouseDown(object s, MouseEventArgs e) => down = e.Button == MouseButtons.Left ? e.Location : Point.Empty;

        void OnMouseMove(object s, MouseEventArgs e)
        {
            if (!behavior.AllowDrag || down.IsEmpty || e.Button != MouseButtons.Left) return;
            Size d = SystemInformation.DragSize;
            if (Math.Abs(e.X - down.X) < d.Width && Math.Abs(e.Y - down.Y) < d.Height) return;
            down = Point.Empty;
            int[] rows = view.GetSelectedRows();
            var start = new StartDragEventArgs { Data = rows, Source = view, Action = DragDropActions.Move, Location = e.Location };
            behavior.Events.RaiseBeginDragDrop(view, start);
            if (start.Cancel) return;
            DragDropEffects done = grid.DoDragDrop(rows, DragDropEffects.Move | DragDropEffects.Copy);
            behavior.Events.RaiseEndDragDrop(view, new EndDragEventArgs { Data = rows, Source = view, Action = (DragDropActions)(int)done });
        }

        /// <summary>
        /// The insert type is always Before in this stub, and the target is always the source view;
        /// DevExpress works out Before, After or Inside from where the pointer is over the target
        /// row.
        /// </summary>
        T Args<T>(DragEventArgs e) where T : DragOverEventArgsBase, new()
            => new T { Data = e.Data?.GetData(typeof(int[])) ?? e.Data, Source = view, Target = view, Location = grid.PointToClient(new Point(e.X, e.Y)), KeyState = e.KeyState, Action = (DragDropActions)(int)(e.AllowedEffect & DragDropEffects.Move), InsertType = InsertType.Before };

        void OnDragOver(object s, DragEventArgs e)
        {
            var a = Args<DragOverEventArgs>(e);
            behavior.Events.RaiseDragOver(view, a);
            e.Effect = (DragDropEffects)(int)a.Action;
        }

        void OnDragDrop(object s, DragEventArgs e) => behavior.Events.RaiseDragDrop(view, Args<DragDropEventArgs>(e));
    }
}
