' Provides the WinForms product context for the licensing UI. The constructor builds the product
' version and a debug log for the base context. Dialogs are owned by the global parent window. A
' default file directory is kept in the registry and falls back to the desktop. Help opens a local
' administrator guide in network-server mode and a web page otherwise. g_ParentHwnd should be set
' before any dialog is shown, and g_Context before DefaultFileDirectory is used.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class LicensingUIContext
    Inherits WinFormsProductContext

    Public Sub New(p_Language As Language, p_Version As String, p_LogFileName As String, p_RegistrySubKeyPath As String, p_ProgramDirectory As String)
        ' The version string becomes a ProductVersion with a second argument of 0, and logging is
        ' switched on or off per local user profile.
        MyBase.New(p_Language, New ProductVersion(p_Version, 0),
                   New DebugLog(p_LogFileName, LogEnabledState.SetPerLocalUserProfile),
                   p_RegistrySubKeyPath, p_ProgramDirectory)

    End Sub

    Protected Overrides ReadOnly Property AppHwnd As IntPtr
        Get
            Return g_ParentHwnd
        End Get
    End Property

    ''' <summary>
    ''' An explicit position wins; otherwise the form is centred on its parent. For the owner, an
    ''' explicit parent form wins. Without one, a GalvatorForm is parented to g_ParentHwnd, other
    ''' forms use it when it is non-zero, and otherwise the dialog has no owner.
    ''' </summary>
    Public Overrides Function DisplayModalDialog(p_Form As Form, Optional p_ParentForm As Form = Nothing, Optional p_Position As FormPosition = Nothing) As DialogResult
        If p_Position IsNot Nothing Then
            p_Position.ApplyToForm(p_Form)
        Else
            p_Form.StartPosition = FormStartPosition.CenterParent
        End If
        If p_ParentForm Is Nothing Then
            If TypeOf p_Form Is GalvatorForm Then
                ' A GalvatorForm is given g_ParentHwnd even when it is IntPtr.Zero.
                CType(p_Form, GalvatorForm).ShowDialogParentedToExcelWindow(g_ParentHwnd)
            ElseIf g_ParentHwnd <> IntPtr.Zero Then
                p_Form.ShowDialog(New HwndWrapper(g_ParentHwnd))
            Else
                p_Form.ShowDialog()
            End If

        Else
            p_Form.ShowDialog(New HwndWrapper(p_ParentForm))
        End If
        ' Reading the form's DialogResult gives one result for all three ways of showing it,
        ' including the GalvatorForm call whose return value is not used.
        Return p_Form.DialogResult
    End Function

    Public Property DefaultFileDirectory As String
        Get
            ' This reads through g_Context rather than this instance, so g_Context must already be
            ' assigned. An empty, missing or nonexistent stored path falls back to the user's
            ' desktop folder.
            Dim l_DefaultFileDir As String = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.Default), "DefaultDirectory", "")
            If String.IsNullOrEmpty(l_DefaultFileDir) OrElse Not IO.Directory.Exists(l_DefaultFileDir) Then
                l_DefaultFileDir = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            End If
            Return l_DefaultFileDir
        End Get
        Set(value As String)
            RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.Default), "DefaultDirectory", value)
        End Set
    End Property

    Public Sub DisplayHelp()
        If g_LibraryMode = Licensing.LibraryMode.NetworkServer Then
            ' The path is ProgramDirectory\Documentation\<language
            ' name>\GuideForAdministrators_<abbreviation>.htm. A missing file throws instead of
            ' silently opening nothing.
            Dim l_path As String = ProgramDirectory & "\Documentation\" & Localization.LanguageName(Language) & "\GuideForAdministrators_" & Localization.LanguageAbbreviation(Language) & ".htm"
            If Not IO.File.Exists(l_path) Then Throw New IO.FileNotFoundException("Could not find the help file " & l_path)
            Process.Start(l_path)
        Else
            WebUtil.OpenWebLocation(GalvatorHTTP.HelpLicenseInstallationGuide, g_Context.Language, False)
        End If
    End Sub

End Class
