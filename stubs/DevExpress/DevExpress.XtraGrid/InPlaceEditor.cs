// Stand-in for DevExpress in-place cell editing of XtraGrid, XtraVerticalGrid and XtraTreeList: a repository item's editor hosted over the cell.
using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraGrid
{
    /// <summary>Shows the editor a repository item creates (text, button, combo, spin ... edit) over a grid cell;
    /// Enter or leaving the editor writes its value back, Escape drops it.</summary>
    internal sealed class InPlaceEditorHost
    {
        readonly DataGridView grid;
        Action<object> commit;
        Action closed;
        bool closing;
        public InPlaceEditorHost(DataGridView grid) { this.grid = grid; grid.Scroll += (s, e) => Close(true); }
        public BaseEdit Editor { get; private set; }
        public int Row { get; private set; } = -1;
        public int Column { get; private set; } = -1;

        /// <summary>True when the item edits through its own editor (check boxes and pictures stay with the grid's cells).</summary>
        public static bool Handles(RepositoryItem item) => item != null && !(item is RepositoryItemCheckEdit) && !(item is RepositoryItemPictureEdit);

        public void Show(RepositoryItem item, object value, int row, int column, Action<object> commit, Action closed)
        {
            Close(true);
            var ed = item.CreateEditor();
            ed.EditValue = value;
            var r = grid.GetCellDisplayRectangle(column, row, false);
            ed.Bounds = new Rectangle(r.X, r.Y, Math.Max(20, r.Width), Math.Max(ed.Height, r.Height));
            ed.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) { e.Handled = true; Close(true); grid.Focus(); }
                else if (e.KeyCode == Keys.Escape) { e.Handled = true; Close(false); grid.Focus(); }
            };
            ed.Leave += (s, e) => { if (!ed.ContainsFocus) Close(true); };
            Editor = ed; Row = row; Column = column; this.commit = commit; this.closed = closed;
            grid.Controls.Add(ed);
            ed.BringToFront();
            ed.Focus();
        }

        /// <summary>Writes the editor's value back and keeps it open.</summary>
        public bool Post()
        {
            if (Editor == null) return true;
            commit?.Invoke(Editor.EditValue);
            return true;
        }

        public void Close(bool post)
        {
            if (Editor == null || closing) return;
            closing = true;
            try
            {
                if (post) Post();
                var ed = Editor; Editor = null; Row = Column = -1;
                grid.Controls.Remove(ed);
                ed.Dispose();
                closed?.Invoke();
            }
            finally { closing = false; }
        }
    }
}
