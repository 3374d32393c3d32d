Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Public Class ExamplesMenu
    ''' <summary>
    ''' Builds the examples menu: the installed examples come first, followed by a heading and
    ''' one command that opens the online model library.
    ''' </summary>
    Friend Shared Function ConstructMenu() As GeneralizedMenu
        'create the examples menu from the known items
        Dim toReturn As New GeneralizedMenu(g_Context.CreateStringServer(LocalizedStringCategory.RibbonControlText, "RibbonMenu_Examples"))

        'Add the regular examples
        g_Context.Examples.AppendToExistingMenu(g_Context, "EvolverCommand_OpenExampleFile", toReturn, Nothing)

        'Add the additional examples
        toReturn.AddLocalizedHeading(Nothing, "AdditionalExamples")
        toReturn.AddLocalizedCommand(Nothing, "EvolverCommand_OnlineModelLibrary", "OnlineModelLibrary_Caption", "OnlineModelLibrary_ToolTip", False, True, True, False)

        Return toReturn
    End Function

    ''' <summary>
    ''' The parameter goes through CInt, so it must be numeric text naming an example ID. Usage
    ''' is recorded only after Workbooks.Open returns, so a file that fails to open is not
    ''' counted.
    ''' </summary>
    Public Shared Sub OpenExampleFromCommand(ByVal p_CommandParameter As String)
        'Find the featured example this command is referencing.
        Dim example As Example = g_Context.Examples.ExampleFromID(CInt(p_CommandParameter))

        'get the path of the file
        Dim l_strExamplePath As String = g_Context.ExamplesDirectory & "\" & example.FileName

        'now open the file for the user
        g_ExcelApplication.Workbooks.Open(l_strExamplePath, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing)

        'record the usage
        g_Context.Telemetry.RecordEvent_Examples_OpenLocal(example.FileName)
    End Sub

    Public Shared Sub OpenOnlineModelLibrary()
        'open up the Online Model Library
        g_Context.OpenWebLocation(GalvatorHTTP.Models, False)

        'record the usage
        g_Context.Telemetry.RecordEvent_Examples_OpenWeb()
    End Sub


End Class
