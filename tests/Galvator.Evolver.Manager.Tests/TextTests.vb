Imports System.Text.RegularExpressions

''' <summary>The dialogs as the ribbon opens them show English text, not the raw keys of strings missing from the resources.</summary>
Public Class TextTests
    Inherits StartedAddin

    ' A missing string reads as its key in angle brackets.
    Private Shared ReadOnly s_RawKey As New Regex("<[\w\.]+>")

    ' The caption, every control's text and the grids' column headers.
    Private Shared Sub AddTexts(p_Control As Control, p_Texts As List(Of String))
        p_Texts.Add(p_Control.Text)
        If TypeOf p_Control Is DataGridView Then p_Texts.AddRange(CType(p_Control, DataGridView).Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.HeaderText))
        For Each l_Child As Control In p_Control.Controls
            AddTexts(l_Child, p_Texts)
        Next
    End Sub

    <Fact>
    Public Sub ModelSettingsAndPreferencesDialogsShowNoRawKeys()
        Started()
        CommandTests.StoredModel()
        Dim l_Texts As New List(Of String)
        For Each l_Command In {"EvolverCommand_Model", "EvolverCommand_Settings", "EvolverCommand_GeneralPreferences"}
            Assert.Empty(Answering(l_Command, Sub(f) AddTexts(f, l_Texts)))
        Next
        Assert.Contains("Evolver - Optimization Settings", l_Texts)
        Assert.Empty(l_Texts.Where(Function(t) s_RawKey.IsMatch(t)))
    End Sub

    Private Shared Sub AddTexts(p_Items As IEnumerable(Of GeneralizedMenuItem), p_Texts As List(Of String))
        For Each l_Item In p_Items
            p_Texts.Add(l_Item.Caption) : p_Texts.Add(l_Item.Tooltip)
            AddTexts(l_Item.ChildItems, p_Texts)
        Next
    End Sub

    ' The ribbon's Evolver and Resources menus: their captions and tooltips, and a command of theirs as the ribbon sends it
    ' (the licence agreement reaches the browser, which this machine lacks). The developer kit's examples list is in the
    ' add-in's program folder. The Evolver menu's DecisionTools submenu lists the suite's add-ins, each enabled where its
    ' launcher is in the installer's Main Directory (System folder); loading one that is not installed is refused.
    <Fact>
    Public Sub ApplicationAndResourcesMenusShowTextAndRunTheirCommands()
        Dim l_Folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "evolver-menus-" & Guid.NewGuid().ToString("N"), "XDK", "Examples")).FullName
        IO.File.WriteAllText(IO.Path.Combine(l_Folder, "ExampleList.xml"), "<examples xmlns='http://www.example.org/galvator/examplecollection'/>")
        Dim l_Main = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(l_Folder))
        IO.File.WriteAllText(IO.Directory.CreateDirectory(IO.Path.Combine(l_Main, "System")).FullName & "/Galvator.PrecisionTree.Launcher.exe", "")
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\Galvator", "Main Directory", l_Main)
        Dim l_Context = Started(p_AddinFolder:=l_Main)
        GetType(ExcelInterface).GetField("m_Notifications", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(g_ExcelInterface, New EvolverNotificationCollection(l_Context))
        Dim l_Resources = EvolverResourcesMenu.ConstructMenu(l_Context)
        Dim l_Menu = EvolverMenu.ConstructMenu(l_Context)
        Dim l_Texts As New List(Of String)
        AddTexts(l_Menu.RootItems, l_Texts)
        AddTexts(l_Resources.RootItems, l_Texts)
        Assert.Contains("License Manager...", l_Texts)
        Assert.Empty(l_Texts.Where(Function(t) t IsNot Nothing AndAlso s_RawKey.IsMatch(t) OrElse IsKeyEcho(t)))
        Dim l_NoBrowser = Record.Exception(Sub() Process.Start(WebUtil.GetHTTP(GalvatorHTTP.EULA))).GetType()
        Command.Execute(l_Resources.RootItems.Single(Function(x) x.InternalName = "ResourcesCommand_ShowEULA").InternalName, CommandSource.Ribbon)
        Assert.IsType(l_NoBrowser, l_Context.Shown.Single())
        Dim l_DecisionTools = l_Menu.RootItems.Single(Function(x) x.InternalName = "ApplicationMenu_DecisionTools").ChildItems
        Assert.Equal({"@RISK False", "Evolver False", "NeuralTools False", "PrecisionTree True", "StatTools False"}, l_DecisionTools.Select(Function(x) $"{x.Caption} {x.Enabled}"))
        Command.Execute("ApplicationCommand_LoadAddin." & l_DecisionTools(2).Parameter, CommandSource.Ribbon)
        Assert.Equal("This add-in is not installed.", l_Context.Shown.Last().Message)
        IO.Directory.Delete(l_Main, True)
    End Sub

End Class
