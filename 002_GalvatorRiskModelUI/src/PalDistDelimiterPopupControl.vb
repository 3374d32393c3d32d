Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.CoreUI

''' <summary>
''' Control used in PalDistDelimiterPopupForm.  Updates to this object
''' should be backwards compatible.  Since the Popup window is a topmost
''' window it cannot receive a control focus when the user clicks
''' on it.  Therefore the owning form that opens the popup will not 
''' loose its focus when the user selects an item, even though that
''' form never receives a control focus due to the user's action.
''' </summary>
''' <remarks></remarks>
Public Class PalDistDelimiterPopupControl
    Private m_Context As RiskContext
    Private m_Localizer As FormLocalizer
    Public Sub New(ByVal p_Context As RiskContext)

        m_Context = p_Context

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_Localizer = New FormLocalizer(p_Context, Me, Nothing)
        m_Localizer.SetControlText(PalTLPLabelLeftPercentile, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalTLPLabelRightPercentile, Nothing, Nothing, Nothing, Nothing, Nothing)
        m_Localizer.SetControlText(PalTLPLabelNumDelimitedCurves, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Both percentiles get the same 0 to 1 bounds. These bounds do not enforce left below
        ' right; ValidatePopup checks that.
        PalTextLeftPercentile.Manager.ConfigureDoubleField(p_Context, PalTLPLabelLeftPercentile, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, False, False, Double.NaN, Double.NaN)
        PalTextRightPercentile.Manager.ConfigureDoubleField(p_Context, PalTLPLabelRightPercentile, TextManagerPercentSupport.AllowPercentDefaultPercent, 0, 1, False, False, Double.NaN, Double.NaN)
        ' Max curves is bounded to 1 through 10.
        PalTextMaxCurves.Manager.ConfigureIntegerField(p_Context, PalTLPLabelNumDelimitedCurves, 1, 10)

    End Sub

    Public Sub SetState(ByVal p_Info As PalDistDelimiterPopupInfo)
        PalTextLeftPercentile.Manager.WriteDoubleToControl(p_Info.LeftPercentile)
        PalTextRightPercentile.Manager.WriteDoubleToControl(p_Info.RightPercentile)
        PalTextMaxCurves.Manager.WriteIntegerToControl(p_Info.MaxNumCurves)
    End Sub

    ''' <summary>
    ''' No validation happens here; call ValidatePopup first.
    ''' </summary>
    Public Sub GetState(ByVal p_Info As PalDistDelimiterPopupInfo)
        p_Info.LeftPercentile = PalTextLeftPercentile.Manager.ReadDoubleFromControl()
        p_Info.RightPercentile = PalTextRightPercentile.Manager.ReadDoubleFromControl()
        p_Info.MaxNumCurves = PalTextMaxCurves.Manager.ReadIntegerFromControl(Integer.MinValue)
    End Sub

    Public Function ValidatePopup() As Boolean

        ' FindForm returns Nothing when the control is not hosted on a form.
        Dim l_Form As Form = Me.FindForm()
        ' Checks stop at the first failure, so only one error shows at a time. The order is
        ' left, right, their ordering, then max curves.
        If PalTextLeftPercentile.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False Then
            Return False
        ElseIf PalTextRightPercentile.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False Then
            Return False
        ElseIf PalTextLeftPercentile.Manager.ReadDoubleFromControl() >= PalTextRightPercentile.Manager.ReadDoubleFromControl() Then
            ' The error is tied to the right percentile field.
            m_Context.DisplayFormError(l_Form, m_Localizer.Message("RightPercentileMustBeGreaterThanLeftPercentile", Nothing, Nothing, Nothing), PalTextRightPercentile, Nothing, Nothing, -1)
            Return False
        ElseIf PalTextMaxCurves.Manager.ValidateInteractive("", Nothing, TextManagerComparisonCriteria.None, Nothing, Nothing, False) = False Then
            Return False

        End If
        Return True

    End Function

End Class

''' <summary>
''' Holds the values that SetState and GetState copy to and from the fields.
''' </summary>
Public Class PalDistDelimiterPopupInfo
    Public Property LeftPercentile As Double
    Public Property RightPercentile As Double
    Public Property MaxNumCurves As Integer
End Class
