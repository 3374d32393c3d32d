using System.Dynamic;
using Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    /// <summary>
    /// The callbacks object the VBA hands the add-in: a method called on it by name runs the workbook macro of that name.
    /// </summary>
    public sealed class WorkbookCallbacks : DynamicObject
    {
        private readonly Workbook m_Book;

        public WorkbookCallbacks(Workbook p_Book)
        {
            m_Book = p_Book;
        }

        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
        {
            result = m_Book.Application.Run(m_Book.Name + "!" + binder.Name, args);
            return true;
        }
    }
}
