Option Explicit On
Option Strict On
Option Infer Off

Imports DevExpress.Skins
Imports DevExpress.XtraEditors
Imports DevExpress.UserSkins
Imports Galvator.DT.Skins

''' <summary>
''' Reference-counted setup of the skins and message box defaults that all products share.
''' </summary>
Public Class Library

    ''' <summary>
    ''' Number of Initialize calls not yet matched by Free. Setup runs when the count goes from
    ''' 0 to 1, and teardown runs when it goes from 1 to 0.
    ''' </summary>
    Private Shared s_InitializationCount As Integer = 0

    Public Sub New()
    End Sub

    'CodeGen# Generate NameOf(IsInitialized) override in sub-class as per comments in method:
    Public Shared Function IsInitialized() As Boolean
        'This method could be copied to a sub-class of this class as 'shadows' to represent
        'the initialization state of the specific product. (This method will still represent
        'the state of the core UI library.)
        Return s_InitializationCount > 0
    End Function

    'CodeGen# Generate NameOf(Initialize) override in same level class as Library as per comments in method:
    Public Shared Function Initialize() As Integer
        'This method could be copied to a same level class to Library specific to the product, 
        'overriding or 'shadowing' it, and if so it could call this base class method or alternatively 
        'not do so and do its own initialization work in its place. 
        'If using a different class name rename this class accordingly and rename this method 
        'and the above 'IsInitialized' method above to represent this, i.e. use 'shadows'.
        If s_InitializationCount = 0 Then InitializeLibrary()
        ' The count rises only after InitializeLibrary returns. If setup throws, the count
        ' stays 0 and the next Initialize call tries setup again.
        s_InitializationCount += 1
        Return s_InitializationCount
    End Function

    'CodeGen# Generate NameOf(Free) override in same level class as Library as per comments in method:
    Public Shared Function Free() As Integer
        'This method could be copied to a same level class to Library specific to the product, 
        'overriding or 'shadowing' it, and if so it could call this base class method or alternatively 
        'not do so and do its own shutdown work in its place
        'If it wants to be changed to return void, then it must be copied into a sub-class as 
        'there is a design requirement to be able to verify on shutdown that all calls to Initialize 
        'in a class with calls to Free
        If s_InitializationCount <= 0 Then
            ' An unbalanced Free throws here, so the count never goes negative.
            Throw New InvalidOperationException("Attempt to free library that was not initialized.")
        End If
        s_InitializationCount -= 1
        ' Teardown waits for the last caller. Two Initialize calls return 1 and then 2; the
        ' first Free returns 1 and leaves the library set up.
        If s_InitializationCount = 0 Then FreeLibrary()
        Return s_InitializationCount
    End Function

    Private Shared Sub InitializeLibrary()

        'Register the supporting Windows theme skin (details are in an non-user editable string resource table for this object)
        'Note, this would be in the main Win32Client project as not a low level item/res file
        SkinManager.Default.RegisterAssembly(GetType(DevExpress.UserSkins.GalvatorSkinProject).Assembly)
        Call WinFormUtil.ApplyDXLookAndFeelPreferences()
        ' Message box text is shown literally, so HTML-like tags in messages are not
        ' interpreted.
        XtraMessageBox.AllowHtmlText = False
        XtraMessageBox.SmartTextWrap = True
        XtraMessageBox.AllowCustomLookAndFeel = False
        XtraMessageBox.UseSkinPaddings = False

        ' Printing uses the standard Windows print dialog instead of the DevExpress one.
        DevExpress.XtraPrinting.Preview.PrintDialogRunner.Instance = New DevExpress.XtraPrinting.Preview.SystemPrintDialogRunner
    End Sub

    Private Shared Sub FreeLibrary()
        'Placeholder method, no clear up required currently
    End Sub

End Class
