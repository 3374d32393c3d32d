' Runs a modal options dialog for distribution graphing and works on a clone of the caller's
' configuration. Edited values reach the caller's object only after the dialog closes with OK.
' Display creates the form and controller. The constructor fills the view, showing Minimum and
' Maximum as date strings when date mode is on. The OK handler pulls the view state into the
' clone. The date-mode handler rewrites the min/max text between date and numeric forms.
Imports Galvator.Risk.MainUI

#Region "Distribution Artist Graphing DialogController class"

Friend Class DistributionArtistOptionsDialogController
    Inherits DialogController
#Region "Constructor"

    ''' <summary>
    ''' The Using block disposes the form once the modal loop returns. The caller's settings object
    ''' is updated field by field, never replaced, even though it is passed ByRef.
    ''' </summary>
    Public Shared Function Display(ByRef settings As DistributionArtistDialogConfiguration, _
                                   Optional p_parent As Form = Nothing) As Boolean
        Using l_Form As New ModelUI.DistributionArtistOptionsDialog(Globals.g_Context)
            Dim dlg As New DistributionArtistOptionsDialogController(l_Form, settings)

            Return dlg.DisplayDialog(p_parent, settings)
        End Using
    End Function
#End Region

    Public Sub New(p_Form As ModelUI.DistributionArtistOptionsDialog, settings As DistributionArtistDialogConfiguration)
        MyBase.New(p_Form)
        m_View = p_Form

        ' All edits land in this clone, so Cancel leaves the caller's configuration exactly as it
        ' was.
        m_FormOptions = settings.Clone()

        With m_View
            .DistributionName = settings.DistributionName
            .DistributionFormat = settings.DistributionFormat

            .DateFormatting = settings.DateMode
            If settings.DateMode Then
                ' In date mode Minimum and Maximum are stored as OLE Automation date serials, so
                ' the view gets them as date text rather than raw doubles.
                .Minimum = Date.FromOADate(settings.Minimum).ToString()
                .Maximum = Date.FromOADate(settings.Maximum).ToString()
            Else
                ' Outside date mode the stored doubles go to the view unchanged.
                .Minimum = settings.Minimum
                .Maximum = settings.Maximum
            End If
            .NumberOfPoints = settings.NumberOfPoints
        End With

        ' Runs after every view field is set, so the view's dependent state is computed from a
        ' fully populated clone.
        Me.UpdateDialog()
    End Sub

#Region "Private Members"
    Private WithEvents m_View As Galvator.Risk.MainUI.IDistributionArtistOptionsDialog
    Private m_FormOptions As Galvator.Risk.MainUI.DistributionArtistDialogConfiguration
#End Region

#Region "DistributionArtistOptionsDialogController Overrides"

    Private Function DisplayDialog(p_parent As Form, _
                                   ByRef settings As DistributionArtistDialogConfiguration) As Boolean

        Globals.g_ExcelInterface.StopBrowsingResults(False)
        ' Only an OK result counts as success; any other way of closing returns False.
        Dim retVal As Boolean = (Globals.g_Context.DisplayModalDialog(Me, p_parent, Nothing) = DialogResult.OK)

        ' Only these six fields are copied back; any other state on the caller's object keeps its
        ' value.
        If retVal Then
            With settings
                .DateMode = m_FormOptions.DateMode
                .DistributionName = m_FormOptions.DistributionName
                .DistributionFormat = m_FormOptions.DistributionFormat
                .Maximum = m_FormOptions.Maximum
                .Minimum = m_FormOptions.Minimum
                .NumberOfPoints = m_FormOptions.NumberOfPoints
            End With
        End If

        Return retVal
    End Function

    ''' <summary>Updates the dialog's array editor and various other items to the current settings</summary>
    ''' <remarks></remarks>
    Private Sub UpdateDialog()
        m_View.UpdateDialogState(m_FormOptions)
    End Sub

    ''' <summary>
    ''' Blank text becomes Nothing. When switching to date mode, non-numeric text passes through
    ''' unchanged, and a valid serial is rendered as a date string. A number that is not a valid
    ''' serial becomes today minus 5 days for the minimum control or today plus 5 days for the
    ''' maximum, so min stays below max. When switching out of date mode, text recognised as a
    ''' non-numeric date becomes its serial as a string, and anything else is returned as is.
    ''' </summary>
    Private Function SwapDateFormating(p_ToDateMode As Boolean, p_CurrentText As String, p_IsMinControl As Boolean) As String
        p_CurrentText = Trim(p_CurrentText)

        If p_CurrentText = vbNullString Then
            Return Nothing
        End If

        If p_ToDateMode Then
            If Not IsNumeric(p_CurrentText) Then
                Return p_CurrentText
            End If

            Dim l_CurrentDouble As Double = CDbl(p_CurrentText)
            If Not Galvator.DT.Core.DateUtil.IsValidDateSerial(l_CurrentDouble) Then
                Return Galvator.DT.Core.DateUtil.CDoubleToDateString(Date.Today.AddDays(IIf(p_IsMinControl, -5, 5)).ToOADate)
            Else
                Return Galvator.DT.Core.DateUtil.CDoubleToDateString(l_CurrentDouble)
            End If
        Else
            If Not Galvator.DT.Core.DateUtil.IsNonNumericDate(p_CurrentText) Then
                Return p_CurrentText
            Else
                Return Convert.ToDateTime(p_CurrentText).ToOADate.ToString
            End If
        End If
    End Function

#End Region
#Region " Diconfiguration Changed Event "


    ''' <summary>
    ''' Copies the view into the clone; DisplayDialog later copies that clone back to the caller.
    ''' Setting the flag to True lets the OK press actually close the dialog.
    ''' </summary>
    Public Sub HandleDialogOK(ByRef actuallyCloseDialog As Boolean) _
    Handles m_View.HandleDialogOK

        m_View.GetDialogState(m_FormOptions)
        actuallyCloseDialog = True
    End Sub


    Public Sub HandleChangeDateMode(IsDateMode As Boolean) _
    Handles m_View.ChangeDateFormat

        ' The minimum is converted with the min flag set and the maximum without it, so any
        ' fallback dates land on either side of today.
        m_View.Minimum = SwapDateFormating(IsDateMode, m_View.Minimum, True)
        m_View.Maximum = SwapDateFormating(IsDateMode, m_View.Maximum, False)
        ' The clone's DateMode is updated before UpdateDialogState, so the refreshed view matches
        ' the newly converted text.
        m_FormOptions.DateMode = IsDateMode
        m_View.DateFormatting = IsDateMode
        m_View.UpdateDialogState(m_FormOptions)

    End Sub

#End Region

End Class

#End Region
