' Shared by the VB test projects (linked into each): an add-in workbook as Excel holds it, the system directory the
' native stand-ins are loaded from, and windows closed as a user cancelling them.
Friend Module AddinTestSupport

    ''' <summary>
    ''' A fresh Excel with an add-in workbook carrying the names every add-in workbook has: the
    ''' Excel strings the localization reads and (unless left out) Formula2TestCell.
    ''' </summary>
    Public Function NewAddinWorkbook(Optional p_WithTestCell As Boolean = True) As Microsoft.Office.Interop.Excel.Workbook
        Dim wb As Microsoft.Office.Interop.Excel.Workbook = New Microsoft.Office.Interop.Excel.ApplicationClass().Workbooks.Add()
        Dim ws As Microsoft.Office.Interop.Excel.Worksheet = wb.Worksheets(1)
        Dim strings() As String = {"=1", "=#N/A", "=#NULL!", "=#DIV/0!", "=#NUM!", "=#REF!", "=#VALUE!", "=TRUE", "=FALSE"}
        For i As Integer = 0 To strings.Length - 1
            ws.Range("B" & (i + 1)).Formula = strings(i)
        Next
        ws.Range("C1").Formula = "=DATE(2000,1,1)"
        ws.Range("C2").Formula = "=TIME(0,0,0)"
        ws.Range("C3").Formula = "=DATEVALUE(""1/1/2000"")"
        wb.Names.Add("Dtools5ExcelStrings", "=Sheet1!$B$1:$B$9")
        wb.Names.Add("DateAndTimeExcelStrings", "=Sheet1!$C$1:$C$3")
        If p_WithTestCell Then wb.Names.Add("Formula2TestCell", "=Sheet1!$A$1")
        Return wb
    End Function

    ''' <summary>The native libraries are loaded from Galvator's system directory: the test folder.</summary>
    Public Sub UseTestFolderAsSystemDirectory()
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator",
                                          "System Directory", AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    ''' <summary>Runs p_Action while closing every window that comes up (as a user cancelling it); their types go to p_Shown.</summary>
    Public Function ClosingWindows(p_Action As Action, p_Shown As List(Of String)) As Exception
        Using l_Timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(x) x.Visible).ToList()
                                             p_Shown.Add(f.GetType().Name)
                                             f.Close()
                                         Next
                                     End Sub
            l_Timer.Start()
            Return Xunit.Record.Exception(p_Action)
        End Using
    End Function

End Module
