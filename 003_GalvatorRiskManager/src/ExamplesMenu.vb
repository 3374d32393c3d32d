Public Class ExamplesMenu
    ''' <summary>
    ''' Path separator for Example Model Names.
    ''' </summary>
    Private Const PathSeparator As String = "\"

    ''' <summary>
    ''' Defines list of Examples Files to the Ribbon Menu List.
    ''' </summary>
    Friend Shared Function ConstructMenu() As Galvator.DT.Core.GeneralizedMenu

        ' The menu lists the installed examples first, then a heading and the online library
        ' command.
        Dim menu = New DT.Core.GeneralizedMenu(Globals.g_Context.CreateStringServer(DT.Core.LocalizedStringCategory.RibbonMenu, "RibbonMenu_Examples"))
        Globals.g_Context.Examples.AppendToExistingMenu(Globals.g_Context, "RiskCommand_OpenExampleFile", menu, Nothing)
        menu.AddLocalizedHeading(Nothing, "AdditionalExamples", False, True)
        menu.AddLocalizedCommand(Nothing, "RiskCommand_OnlineModelLibrary", "OnlineModelLibrary_Caption", "OnlineModelLibrary_ToolTip", False, True, True, False, "", Nothing, "")

        Return menu
    End Function

    ''' <summary>
    ''' Implementation for 'Open Example Files' dropdown item on Ribbon Menu.
    ''' </summary>
    ''' <param name="p_CommandParameter">Example to open from Ribbon Menu, passed a string containing an ID which
    ''' represents which example to open.</param>
    Public Shared Sub OpenExampleFromCommand(ByVal p_CommandParameter As String)
        ' The parameter must be numeric text, because CInt throws otherwise.
        Dim example As DT.Core.Example = Globals.g_Context.Examples.ExampleFromID(CInt(p_CommandParameter))
        Dim myFull As String = Globals.g_Context.ExamplesDirectory & PathSeparator & example.FileName

        ' The extension is lower-cased so ".PBIX" and ".pbix" are handled alike.
        Select Case System.IO.Path.GetExtension(myFull).ToLower()
            Case ".pbix"
                ' The file is opened through its shell association. Any failure to start it is
                ' reported as Power BI being required.
                Try
                    System.Diagnostics.Process.Start(myFull)
                Catch ex As Exception
                    Globals.g_Context.DisplayAppMessage(GetMessageString("PowerBIRequired"), False, Nothing)
                End Try
            Case Else
                ' Every other extension is opened as an Excel workbook.
                Globals.g_ExcelApplication.Workbooks.Open(myFull)
        End Select

        ' This is also recorded when the Power BI file failed to start. It is not reached if
        ' Workbooks.Open throws.
        Globals.g_Context.Telemetry.RecordEvent_Examples_OpenLocal(example.FileName)
    End Sub

    Public Shared Sub OpenOnlineModelLibrary()

        Globals.g_Context.OpenWebLocation(DT.Core.GalvatorHTTP.Models, False)

        Globals.g_Context.Telemetry.RecordEvent_Examples_OpenWeb()
    End Sub

    Private Shared Function GetMessageString(ByVal p_PartialResourceKey As String, Optional ByVal p_SubstitutionArg0 As String = Nothing, Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing, Optional ByVal p_SubstitutionArg3 As String = Nothing) As String
        ' Keys are looked up with the "RibbonMenu_" prefix added.
        Return Globals.g_Context.ResourceString(DT.Core.LocalizedStringCategory.RibbonMenu, "RibbonMenu_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

End Class
