Imports System.Reflection

' An add-in's product context with no licence attached, as after a refused checkout. The
' product's system directory (where the licence libraries live) is this test's folder.
Friend Class TestContext
    Inherits WinFormsProductContext
    Public Sub New()
        MyBase.New(Product.Risk, New ProductVersion("8.6.1", 42), New DebugLog("LicensingTests.log", LogEnabledState.Disabled), AppDomain.CurrentDomain.BaseDirectory)
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\" & If(Environment.Is64BitProcess, "Wow6432Node\", "") & "Galvator", "System Directory", AppDomain.CurrentDomain.BaseDirectory)
    End Sub
End Class

' Drives the modal windows of a run: each step acts on the next window of its type once that
' window is topmost (after the timer tick, so a step may open further modal windows). Message
' boxes are read (into Messages) and closed.
Friend Class UiScript
    Implements IDisposable
    Private ReadOnly m_Steps As Queue(Of KeyValuePair(Of Type, Action(Of Form)))
    Private WithEvents m_Timer As New Timer With {.Interval = 200}
    Public ReadOnly Messages As New List(Of String)

    Public Sub New(ParamArray p_Steps As KeyValuePair(Of Type, Action(Of Form))())
        m_Steps = New Queue(Of KeyValuePair(Of Type, Action(Of Form)))(p_Steps)
        m_Timer.Start()
    End Sub

    Public Shared Function [On](Of T As Form)(p_Action As Action(Of Form)) As KeyValuePair(Of Type, Action(Of Form))
        Return New KeyValuePair(Of Type, Action(Of Form))(GetType(T), p_Action)
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        Dim l_Form As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) Not f.IsDisposed AndAlso f.Visible)
        If l_Form Is Nothing Then Return
        Dim l_Text As FieldInfo = l_Form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
        If l_Text IsNot Nothing Then
            Messages.Add(CStr(l_Text.GetValue(l_Form)))
            l_Form.Close()
        ElseIf m_Steps.Count > 0 AndAlso m_Steps.Peek().Key.IsInstanceOfType(l_Form) Then
            Dim l_Action As Action(Of Form) = m_Steps.Dequeue().Value
            l_Form.BeginInvoke(l_Action, l_Form)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class

Friend Module Ui
    Public Function Find(Of T As Control)(p_Form As Form, p_Name As String) As T
        Return CType(p_Form.Controls.Find(p_Name, True).First(), T)
    End Function

    ' The licence actions the licence manager offers, in button order.
    Public Function OfferedActions(p_Dialog As Form) As List(Of ClientLicenseAction)
        Return Enumerable.Range(1, 4).Select(Function(i) Find(Of DevExpress.XtraEditors.SimpleButton)(p_Dialog, "DXButtonAction" & i)).
            Where(Function(b) b.Visible).Select(Function(b) CType(b.Tag, ClientLicenseAction)).ToList()
    End Function

    ' Presses a button of a dialog (GalvatorDialog's OK and Cancel are "DXButtonOK"/"DXButtonCancel").
    Public Sub Click(p_Form As Form, p_Name As String)
        Find(Of DevExpress.XtraEditors.SimpleButton)(p_Form, p_Name).PerformClick()
    End Sub

    ' A licence record as the licence libraries hand it over.
    Public Function LicenseInfo(p_Source As LicenseSource, Optional p_Reason As FailureReason = FailureReason.None, Optional p_Status As ActivationStatus = ActivationStatus.None,
                                Optional p_Type As ProductLicenseType = ProductLicenseType.Paid) As PalFlexServerLicenseInfo
        Return New PalFlexServerLicenseInfo With {.Source = p_Source, .FailureReason = p_Reason, .ActivationStatus = p_Status, .ProductType = p_Type,
            .LicenseProduct = Product.Risk, .ActivationID = "DTSN-0000-0000-0000", .ExpirationDate = New DateInfo(Date.Today.AddDays(30)),
            .MaintenanceExpirationDate = New DateInfo(Date.Today.AddDays(30)), .EffectiveMaxBorrowDays = 7, .PermissionsByProduct = New Integer(,) {}}
    End Function

    Public Sub ClickAction(p_Dialog As Form, p_Action As ClientLicenseAction)
        Enumerable.Range(1, 4).Select(Function(i) Find(Of DevExpress.XtraEditors.SimpleButton)(p_Dialog, "DXButtonAction" & i)).
            First(Function(b) b.Visible AndAlso CType(b.Tag, ClientLicenseAction) = p_Action).PerformClick()
    End Sub
End Module
