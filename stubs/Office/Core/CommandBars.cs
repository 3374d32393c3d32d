// Stand-in for the Office command bars (Microsoft.Office.Core): menus and buttons kept in memory, whose OnAction
// macro runs through the host application's Run when a control is executed.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Microsoft.Office.Core
{
    public interface CommandBars : IEnumerable
    {
        int Count { get; }
        CommandBar this[object Index] { get; }
        void ExecuteMso(string idMso);
        bool GetEnabledMso(string idMso);
        bool GetPressedMso(string idMso);
    }

    public interface CommandBar
    {
        string Name { get; }
        CommandBarControls Controls { get; }
        bool Enabled { get; set; }
        bool Visible { get; set; }
        CommandBarControl FindControl(object Type = null, object Id = null, object Tag = null, object Visible = null, object Recursive = null);
        void Delete();
    }

    public interface CommandBarControls : IEnumerable
    {
        int Count { get; }
        CommandBarControl this[object Index] { get; }
        CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null);
    }

    public interface CommandBarControl
    {
        MsoControlType Type { get; }
        object Parent { get; }
        bool BeginGroup { get; set; }
        string Caption { get; set; }
        bool Enabled { get; set; }
        string OnAction { get; set; }
        string Parameter { get; set; }
        string Tag { get; set; }
        bool Visible { get; set; }
        void Delete(object Temporary = null);
        void Execute();
    }

    public interface CommandBarButton : CommandBarControl
    {
        stdole.IPictureDisp Picture { get; set; }
        stdole.IPictureDisp Mask { get; set; }
        MsoButtonState State { get; set; }
    }

    public interface CommandBarPopup : CommandBarControl
    {
        CommandBarControls Controls { get; }
    }

    /// <summary>The application's command bars, made on first use by name (Excel's built-in bars such as "Cell").</summary>
    public class CommandBarsClass : CommandBars
    {
        readonly object m_App;
        readonly List<CommandBarClass> m_Bars = new List<CommandBarClass>();
        public CommandBarsClass(object app) { m_App = app; }
        public int Count => m_Bars.Count;
        public CommandBar this[object Index]
        {
            get
            {
                if (Index is string name)
                {
                    var bar = m_Bars.FirstOrDefault(b => string.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase));
                    // A name that matches no bar adds a new empty bar here, whereas Office raises
                    // an error when a command bar name is unknown.
                    if (bar == null) m_Bars.Add(bar = new CommandBarClass(m_App, name, this));
                    return bar;
                }
                return m_Bars[Convert.ToInt32(Index) - 1];
            }
        }
        public IEnumerator GetEnumerator() => m_Bars.GetEnumerator();
        internal void Remove(CommandBarClass bar) => m_Bars.Remove(bar);

        /// <summary>Ribbon commands: a toggle (such as DesignMode) flips its pressed state; a host may disable commands.</summary>
        readonly HashSet<string> m_Pressed = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        public readonly HashSet<string> DisabledMso = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Executing only flips the id's pressed state, and enabled state comes only from
        /// DisabledMso; unlike Office, no built-in command is carried out.
        /// </summary>
        public void ExecuteMso(string idMso)
        {
            if (!GetEnabledMso(idMso)) throw new System.Runtime.InteropServices.COMException("The command '" + idMso + "' is not enabled.", unchecked((int)0x80004005));
            if (!m_Pressed.Remove(idMso)) m_Pressed.Add(idMso);
        }
        public bool GetEnabledMso(string idMso) => !DisabledMso.Contains(idMso);
        public bool GetPressedMso(string idMso) => m_Pressed.Contains(idMso);
    }

    public class CommandBarClass : CommandBar
    {
        internal readonly object App;
        readonly ControlsClass m_Controls;
        readonly CommandBarsClass m_Owner;
        public CommandBarClass(object app, string name, CommandBarsClass owner) { App = app; Name = name; m_Owner = owner; m_Controls = new ControlsClass(this); }
        /// <summary>Removes a custom bar; asked again by name, it comes back empty.</summary>
        public void Delete() => m_Owner.Remove(this);
        public string Name { get; }
        public CommandBarControls Controls => m_Controls;
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        /// <summary>
        /// Id is ignored here, so a search by Id alone returns the first control, while Office
        /// matches the control's Id.
        /// </summary>
        public CommandBarControl FindControl(object Type = null, object Id = null, object Tag = null, object Visible = null, object Recursive = null)
        {
            bool deep = Recursive is bool r && r;
            return m_Controls.All(deep).FirstOrDefault(c =>
                (!Given(Type) || (int)c.Type == Convert.ToInt32(Type)) && (!Given(Tag) || c.Tag == (string)Tag) &&
                (!Given(Visible) || c.Visible == Convert.ToBoolean(Visible)));
        }
        internal static bool Given(object o) => o != null && !(o is Missing);
    }

    public class ControlsClass : CommandBarControls
    {
        internal readonly List<ControlClass> Items = new List<ControlClass>();
        readonly object m_Parent;
        internal ControlsClass(object parent) { m_Parent = parent; }
        internal object App => m_Parent is CommandBarClass b ? b.App : ((ControlClass)m_Parent).App;
        public int Count => Items.Count;
        public CommandBarControl this[object Index] => Index is string s ? Items.First(c => c.Caption.Replace("&", "") == s.Replace("&", "")) : (CommandBarControl)Items[Convert.ToInt32(Index) - 1];
        /// <summary>
        /// Id and Temporary are ignored here, so no built-in control is added for a given Id as
        /// Office would do.
        /// </summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            var type = CommandBarClass.Given(Type) ? (MsoControlType)Convert.ToInt32(Type) : MsoControlType.msoControlButton;
            var c = new ControlClass(this, type);
            if (CommandBarClass.Given(Parameter)) c.Parameter = Convert.ToString(Parameter);
            int at = CommandBarClass.Given(Before) ? Math.Min(Math.Max(Convert.ToInt32(Before) - 1, 0), Items.Count) : Items.Count;
            Items.Insert(at, c);
            return c;
        }
        internal IEnumerable<ControlClass> All(bool deep) =>
            Items.SelectMany(c => deep && c.Children != null ? new[] { c }.Concat(c.Children.All(true)) : new[] { c });
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    /// <summary>One button or popup; a popup holds its own controls.</summary>
    public class ControlClass : CommandBarButton, CommandBarPopup
    {
        readonly ControlsClass m_Owner;
        internal readonly ControlsClass Children;
        internal ControlClass(ControlsClass owner, MsoControlType type)
        {
            m_Owner = owner; Type = type;
            if (type == MsoControlType.msoControlPopup) Children = new ControlsClass(this);
        }
        internal object App => m_Owner.App;
        public MsoControlType Type { get; }
        public object Parent => m_Owner;
        public bool BeginGroup { get; set; }
        public string Caption { get; set; } = "";
        public bool Enabled { get; set; } = true;
        public string OnAction { get; set; } = "";
        public string Parameter { get; set; } = "";
        public string Tag { get; set; } = "";
        public bool Visible { get; set; } = true;
        public stdole.IPictureDisp Picture { get; set; }
        public stdole.IPictureDisp Mask { get; set; }
        public MsoButtonState State { get; set; }
        public CommandBarControls Controls => Children ?? throw new InvalidOperationException("Only a popup control holds controls.");
        public void Delete(object Temporary = null) => m_Owner.Items.Remove(this);
        /// <summary>What clicking the control does: runs its OnAction macro through the application's Run.</summary>
        public void Execute()
        {
            if (!Enabled || string.IsNullOrEmpty(OnAction)) return;
            App.GetType().GetMethod("Run").Invoke(App, new object[] { OnAction, new object[0] });
        }
    }

    public interface DocumentProperty
    {
        string Name { get; }
        object Value { get; set; }
    }

    public interface DocumentProperties : IEnumerable
    {
        int Count { get; }
        DocumentProperty this[object Index] { get; }
    }

    /// <summary>A workbook's built-in document properties (Title, Subject, Author, ...), empty until set.</summary>
    public class DocumentPropertiesClass : DocumentProperties
    {
        /// <summary>
        /// Only ten names are listed; Office has more built-in properties, such as Creation Date,
        /// and asking for those here throws ArgumentException.
        /// </summary>
        static readonly string[] Names = { "Title", "Subject", "Author", "Keywords", "Comments", "Template", "Last Author", "Revision Number", "Application Name", "Company" };
        readonly List<PropertyClass> m_Items = Names.Select(n => new PropertyClass(n)).ToList();
        public int Count => m_Items.Count;
        public DocumentProperty this[object Index] =>
            Index is string s ? m_Items.FirstOrDefault(p => string.Equals(p.Name, s, StringComparison.OrdinalIgnoreCase)) ?? throw new ArgumentException("Invalid property name: " + s)
                              : (DocumentProperty)m_Items[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => m_Items.GetEnumerator();
        class PropertyClass : DocumentProperty
        {
            object m_Value;
            public PropertyClass(string name) { Name = name; }
            public string Name { get; }
            public object Value { get => m_Value ?? throw new InvalidOperationException("The property '" + Name + "' has no value."); set => m_Value = value; }
        }
    }
}
