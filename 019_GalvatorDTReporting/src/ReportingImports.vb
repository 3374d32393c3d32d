Imports Excel = Microsoft.Office.Interop.Excel
