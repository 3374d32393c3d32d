' Shows a modal dialog that lets the user switch one distribution between its standard arguments
' and percentile-based alternate parameters, and returns the resulting parameterization. The
' constructor works out how many rows are needed and whether the source uses formulas. It picks
' starting values from the source, then from the stored user defaults, then from preferences, and
' ConfigureAltParamTable builds one row of controls per parameter. UpdateDialog keeps the enabled
' states in step with the check boxes, OnOKClick runs ValidateDialog before the dialog may close,
' and Display then reads GetUpdatedParameterization. m_PreventEvents stops the CheckedChanged
' handlers from calling UpdateDialog while code is changing the controls.
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Friend Class AltParameterizationDialog
    Inherits GalvatorDialog

    ' This dialog edits the alternate parameterization of a single Distribution.

#Region "Shared Methods"
    ''' <summary>
    ''' Returns False and leaves p_Parameterization untouched unless the dialog closes with OK. On
    ''' OK the ByRef argument is replaced by the result of GetUpdatedParameterization, which can be
    ''' the very same source object when alternate parameters stay off.
    ''' </summary>
    Public Shared Function Display(ByVal p_Context As Main.RiskContext,
                                   ByVal p_Parent As Form,
                                   ByRef p_Parameterization As Main.RiskDistributionParameterization,
                                   ByVal p_sourcePDF As Core.Distribution) As Boolean
        Using l_Dialog As New AltParameterizationDialog(p_Context, p_Parameterization, p_sourcePDF)
            If Not (p_Context.DisplayModalDialog(l_Dialog, p_Parent, Nothing) = DialogResult.OK) Then
                Return False
            End If
            ' The result is read inside the Using block because GetUpdatedParameterization reads
            ' the row controls, and the dialog is disposed when the block ends.
            p_Parameterization = l_Dialog.GetUpdatedParameterization()
            Return True
        End Using
    End Function
#End Region

#Region "Friend Types, Constants, and Data Members"
    Private ReadOnly m_Context As Main.RiskContext

    ''' <summary>
    ''' Set while code changes Checked values, so that the handlers skip UpdateDialog. It is cleared
    ''' at the end of the constructor's setup and in UpdateDialog's Finally block.
    ''' </summary>
    Private m_PreventEvents As Boolean

    Private ReadOnly m_SourceParameterization As Main.RiskDistributionParameterization
    ''' <summary>
    ''' Stays Nothing when building it from the stored default string throws, so every use first
    ''' checks it against Nothing.
    ''' </summary>
    Private ReadOnly m_DefaultParameterization As Main.RiskDistributionParameterization
    Private ReadOnly m_SourcePDF As Core.Distribution

    Private ReadOnly m_DistType As FitLib.DistributionType

    Private ReadOnly m_NumStdParameters As Int32
    Private ReadOnly m_UseExtraLocationParameter As Boolean
    ''' <summary>
    ''' One row per standard argument, plus a final Location row when the type asks for it. For
    ''' example, two standard arguments with the extra location give three rows, and index 2 is the
    ''' Location row.
    ''' </summary>
    Private ReadOnly m_NumAltParameters As Int32
    ''' <summary>
    ''' When True, the warning button is shown, the parameter group and the descending-percentile
    ''' check are disabled, ValidateDialog accepts anything, and "SetAsDefaults" is greyed out.
    ''' </summary>
    Private ReadOnly m_AlternateParameterizationIsComplex As Boolean
    ''' <summary>
    ''' One element per row, indexed like the rows of TLPanelParameters. It is filled in place by
    ''' ConfigureAltParamTable.
    ''' </summary>
    Private m_AltParamControls() As AltParamControlCollection

#End Region

#Region "Constructor"
    Public Sub New(ByVal p_Context As Main.RiskContext,
                   ByVal p_SourceParameterization As Main.RiskDistributionParameterization,
                   ByVal p_SourcePDF As Core.Distribution)

        MyBase.New(p_Context)

        m_Context = p_Context

        ' Initialize any components added in the Forms editor
        InitializeComponent()

        ' Precondition checked before any field is set, so an unsupported type never produces a
        ' half-built dialog.
        If Not FitLib.PDFAltParamsAllowed(p_SourceParameterization.DistributionType) Then
            Throw New Exception("AltParameterization not allowed for this distribution type.")
        End If

        m_SourceParameterization = p_SourceParameterization
        m_SourcePDF = p_SourcePDF

        ' OK, let's see if this is one of the ones that wants the extra location field.
        m_DistType = m_SourceParameterization.DistributionType
        m_NumStdParameters = FitLib.PDFGetArgCount(m_DistType)
        m_UseExtraLocationParameter = FitLib.PDFAltParamsUseAdditionalLocationParameter(m_DistType)
        m_NumAltParameters = m_NumStdParameters + If(m_UseExtraLocationParameter, 1, 0)

        ' Parameterization is complex when it uses any formulas -- which closes the dialog for editing
        m_AlternateParameterizationIsComplex = False
        ' Formulas are only looked for when the source already uses an alternate mode. A
        ' standard-mode source is never complex.
        If m_SourceParameterization.AlternateParameterMode <> FitLib.AlternateParameterMode.NotUsed Then
            For Each l_Def In m_SourceParameterization.BasicParameterDefinitions
                If l_Def.UsesFormulaicDefinition Then
                    m_AlternateParameterizationIsComplex = True
                End If
            Next l_Def
        End If

        ' We use the previous setup as a source of defaults.
        Try
            ' The parameterization defined here is used as a default parameterization for the dialog.
            Dim l_PDFType As String = Main.RiskFunctions.UserDefaultAltParameterization(p_Context, m_DistType, True)
            ' Any exception from reading or parsing the stored string is swallowed, which leaves
            ' m_DefaultParameterization as Nothing and makes the dialog fall back to its built-in
            ' percentiles.
            m_DefaultParameterization = New Main.RiskDistributionParameterization(m_Context, m_SourceParameterization.ContextCell, l_PDFType)

        Catch l_Ex As Exception
            ' We accept the internal default.alternate parameterization.
        End Try

        ' Initialize check radio.
        Dim l_UseCumDescPercentiles As Boolean
        ' The source's own mode comes first, then the stored default, and finally the application
        ' preference.
        If m_SourceParameterization.AlternateParameterMode <> FitLib.AlternateParameterMode.NotUsed Then
            l_UseCumDescPercentiles = (m_SourceParameterization.AlternateParameterMode = FitLib.AlternateParameterMode.CumDesPercentiles)
        ElseIf m_DefaultParameterization IsNot Nothing Then
            l_UseCumDescPercentiles = (m_DefaultParameterization.AlternateParameterMode = FitLib.AlternateParameterMode.CumDesPercentiles)
        Else
            l_UseCumDescPercentiles = m_Context.Preferences.CumulativeDescendingPercentiles
        End If

        Localizer.SetWindowCaption(Nothing)

        ' Tune up the buttons on the bottom of the dialog.

        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings)

        Localizer.SetControlText(DXCheckUseAltParameters)
        Localizer.SetControlText(DXCheckUseCumDescendingPercentiles)
        Localizer.SetControlText(DXGroupParameters)
        ApplySVGButtonImage(DXButtonWarning.ImageOptions, SVGButtonImage.Warning, 16)
        Localizer.SetControlTooltipTitle(DXButtonWarning)
        Localizer.SetControlTooltip(DXButtonWarning)

        ' The flag keeps the initial Checked assignments and table setup from reaching
        ' UpdateDialog before the row controls exist. UpdateDialog is then called once,
        ' explicitly, after the flag is cleared.
        m_PreventEvents = True
        ' Checked whenever the stored mode's integer value is nonzero.
        DXCheckUseAltParameters.Checked = (CType(m_SourceParameterization.AlternateParameterMode, Int32) <> 0)
        DXCheckUseCumDescendingPercentiles.Checked = l_UseCumDescPercentiles

        ConfigureAltParamTable()
        m_PreventEvents = False

        UpdateDialog()
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Three passes: decide for each row whether it keeps its standard argument, choose the
    ''' percentile text for each row, then create and place the row controls and attach their
    ''' handlers.
    ''' </summary>
    Private Sub ConfigureAltParamTable()
        ' True means the row keeps the standard argument, and False means the row is driven by a
        ' percentile. Rows not marked below stay False and start as percentiles.
        Dim l_UsageExists() As Boolean = New Boolean(0 To m_NumAltParameters - 1) {}
        If m_SourceParameterization.AlternateParameterMode <> FitLib.AlternateParameterMode.NotUsed Then
            For Each l_Param In m_SourceParameterization.BasicParameterDefinitions
                Dim l_AltParamType As FitLib.AlternateParameterType = CType(l_Param, Main.RiskDistributionAlternateParameterDefinition).AltParameterType
                ' Location maps to the last row and a nonnegative type maps to the row with that
                ' index. Any other type marks no row.
                Select Case l_AltParamType
                    Case FitLib.AlternateParameterType.Location
                        l_UsageExists(m_NumAltParameters - 1) = True
                    Case Is >= 0
                        l_UsageExists(l_AltParamType) = True
                End Select
            Next l_Param
        ElseIf m_DefaultParameterization IsNot Nothing Then
            For Each l_Param In m_DefaultParameterization.BasicParameterDefinitions
                Dim l_AltParamType As FitLib.AlternateParameterType = CType(l_Param, Main.RiskDistributionAlternateParameterDefinition).AltParameterType
                Select Case l_AltParamType
                    Case FitLib.AlternateParameterType.Location
                        l_UsageExists(m_NumAltParameters - 1) = True
                    Case Is >= 0
                        l_UsageExists(l_AltParamType) = True
                End Select
            Next l_Param
        End If

        ' The built-in thresholds are spread symmetrically, for example three rows give 5%, 50%
        ' and 95%. For counts outside 1 to 4 the entries keep their Nothing values, because there
        ' is no Case Else.
        Dim l_PercentileText(0 To m_NumAltParameters - 1) As String
        Select Case m_NumAltParameters
            Case 1
                l_PercentileText = {"50%"}
            Case 2
                l_PercentileText = {"5%", "95%"}
            Case 3
                l_PercentileText = {"5%", "50%", "95%"}
            Case 4
                l_PercentileText = {"5%", "25%", "75%", "95%"}
        End Select

        ' Works by position: the i-th definition of the stored default, when it is a Percentile,
        ' supplies row i's text.
        If m_DefaultParameterization IsNot Nothing Then
            For l_Idx = 0 To m_NumAltParameters - 1
                Dim l_ParamDef As Main.RiskDistributionAlternateParameterDefinition = CType(m_DefaultParameterization.BasicParameterDefinitions(l_Idx), Main.RiskDistributionAlternateParameterDefinition)
                If l_ParamDef.AltParameterType = FitLib.AlternateParameterType.Percentile Then
                    l_PercentileText(l_Idx) = l_ParamDef.DisplayText
                End If
            Next l_Idx
        End If

        ' The source's percentiles fill the percentile rows in order, skipping rows that keep a
        ' standard argument. For example, usage {True, False, False} with source percentiles 10%
        ' and 90% puts 10% in row 1 and 90% in row 2. Extra percentiles beyond the last row are
        ' dropped.
        If m_SourceParameterization.AlternateParameterMode <> FitLib.AlternateParameterMode.NotUsed Then
            Dim l_CurPercentileIdx As Int32 = 0
            For Each l_Param In m_SourceParameterization.BasicParameterDefinitions
                Dim l_ParamDef As Main.RiskDistributionAlternateParameterDefinition = CType(l_Param, Main.RiskDistributionAlternateParameterDefinition)
                If l_ParamDef.AltParameterType = FitLib.AlternateParameterType.Percentile Then
                    While l_CurPercentileIdx < m_NumAltParameters AndAlso l_UsageExists(l_CurPercentileIdx)
                        l_CurPercentileIdx += 1
                    End While
                    If l_CurPercentileIdx >= m_NumAltParameters Then
                        Exit For
                    End If
                    l_PercentileText(l_CurPercentileIdx) = l_ParamDef.DisplayText
                    l_CurPercentileIdx += 1
                End If
            Next l_Param
        End If

        TLPanelParameters.RowCount = m_NumAltParameters
        TLPanelParameters.ColumnCount = 3
        ReDim m_AltParamControls(0 To m_NumAltParameters - 1)
        For l_Idx As Int32 = 0 To m_NumAltParameters - 1
            With m_AltParamControls(l_Idx)
                ' 1st col - Text
                .DXCheckStdArg = New CheckEdit
                .DXCheckStdArg.Properties.CheckStyle = CheckStyles.Radio
                ' Giving both radios in a row the same RadioGroupIndex makes them exclusive, so
                ' checking the percentile radio unchecks that row's standard radio. Each row is
                ' its own group.
                .DXCheckStdArg.Properties.RadioGroupIndex = l_Idx
                .DXCheckStdArg.Name = "DXCheckStdArg"
                ' The final row is labelled Location only when the extra location parameter is in
                ' use. Every other row takes its argument name from FitLib.
                If m_UseExtraLocationParameter And l_Idx = m_NumAltParameters - 1 Then
                    Localizer.SetControlText(.DXCheckStdArg, "Location")
                Else
                    .DXCheckStdArg.Text = FitLib.PDFGetArgName(m_DistType, l_Idx, True, Context.Language)
                End If
                .DXCheckStdArg.Checked = l_UsageExists(l_Idx)
                .DXCheckStdArg.Dock = DockStyle.Fill
                TLPanelParameters.Controls.Add(.DXCheckStdArg, 0, l_Idx)
                ' 2nd col - c/dv radio
                .DXCheckPercentileArg = New CheckEdit
                .DXCheckPercentileArg.Properties.CheckStyle = CheckStyles.Radio
                .DXCheckPercentileArg.Properties.RadioGroupIndex = l_Idx
                .DXCheckPercentileArg.Name = "DXCheckPercentileArg"
                ' Each of the first four rows places its shortcut on a different character (index
                ' 0 to 3), so the access keys do not clash. Later rows get no shortcut.
                If l_Idx < 4 Then
                    ' This inserts an ampersand in front of the jth character of the localized string.
                    ' We use this to add our keyboard shortcuts.
                    ' The real trick is not to choose shortcut characters for one value that make
                    ' it unusable in another localization.
                    .DXCheckPercentileArg.Text = Localizer.ControlText(.DXCheckPercentileArg).Insert(l_Idx, "&")
                Else
                    .DXCheckPercentileArg.Text = Localizer.ControlText(.DXCheckPercentileArg)
                End If
                ' Starts as the complement of the standard radio, so exactly one radio per row
                ' begins checked.
                .DXCheckPercentileArg.Checked = Not l_UsageExists(l_Idx)
                .DXCheckPercentileArg.Dock = DockStyle.Fill
                .DXCheckPercentileArg.Tag = l_Idx
                TLPanelParameters.Controls.Add(.DXCheckPercentileArg, 1, l_Idx)
                ' 3rd col - percentile threshold
                .PalTextEditPercentile = New PalTextEdit
                .PalTextEditPercentile.Dock = DockStyle.Fill
                .PalTextEditPercentile.Text = l_PercentileText(l_Idx)
                .PalTextEditPercentile.Tag = l_Idx
                ' Set up as a numeric field that accepts percent input. ValidateDialog and
                ' GetUpdatedParameterization read it back with ReadDoubleFromControl.
                .PalTextEditPercentile.Manager().ConfigureDoubleField(Context,, TextManagerPercentSupport.AllowPercentDefaultNonPercent)
                TLPanelParameters.Controls.Add(.PalTextEditPercentile, 2, l_Idx)
            End With   ' l_Controls
        Next l_Idx   ' For each column

        ' Handlers are attached only after every row exists and its initial Checked values are
        ' set. That way the setup above cannot fire them.
        For l_Idx As Int32 = 0 To m_NumAltParameters - 1
            With m_AltParamControls(l_Idx)
                AddHandler .DXCheckStdArg.CheckedChanged, AddressOf OptionClickEventHandler
                AddHandler .DXCheckPercentileArg.CheckedChanged, AddressOf OptionClickEventHandler
            End With
        Next
    End Sub

    ''' <summary>
    ''' Recomputes what is visible and enabled from the current check states. It sets
    ''' m_PreventEvents so that its own changes cannot re-enter, swallows any exception, and always
    ''' clears the flag in Finally.
    ''' </summary>
    Private Sub UpdateDialog()
        Try
            m_PreventEvents = True

            ' So is this a percentile thing, or an alt parameterization thing?

            Dim l_UseAltParams As Boolean = DXCheckUseAltParameters.Checked

            DXButtonWarning.Visible = m_AlternateParameterizationIsComplex

            DXCheckUseCumDescendingPercentiles.Enabled = l_UseAltParams And (Not m_AlternateParameterizationIsComplex)
            ' Disabling the whole group overrides the per-row Enabled values set below.
            DXGroupParameters.Enabled = l_UseAltParams And (Not m_AlternateParameterizationIsComplex)
            For Each l_Control In m_AltParamControls

                ' Enable/disable the parameter edit field
                Dim l_UseAltDescriptor As Boolean = l_Control.DXCheckPercentileArg.Checked
                ' A threshold box is editable only while its row's percentile radio is checked.
                l_Control.PalTextEditPercentile.Enabled = l_UseAltDescriptor

            Next

        Catch l_Ex As Exception

        Finally
            m_PreventEvents = False
        End Try

    End Sub

    ''' <summary>
    ''' Passes straight through when alternate parameters are off or the source is complex.
    ''' Otherwise it needs at least one percentile row, and each checked value must be a number from
    ''' 0 to 1 inclusive and must differ from the values of earlier checked rows. For example, 0.05
    ''' in two rows is rejected at the second row. The first failure shows an error at its box and
    ''' returns False.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        If Not DXCheckUseAltParameters.Checked Then
            Return True
        End If

        If m_AlternateParameterizationIsComplex Then
            Return True
        End If

        Dim l_AtLeastOnePercentile As Boolean
        For l_Idx = 0 To m_NumAltParameters - 1
            If m_AltParamControls(l_Idx).DXCheckPercentileArg.Checked Then
                l_AtLeastOnePercentile = True
                Exit For
            End If
        Next l_Idx
        If Not l_AtLeastOnePercentile Then
            ' Need at least one Percentile.
            Context.DisplayFormError(Me, Localizer.Message("SelectAtLeastOnePercentile"))
            Return False
        End If
        Dim l_PercentileThresholds(0 To m_NumAltParameters - 1) As Double
        For l_Idx = 0 To m_NumAltParameters - 1
            If m_AltParamControls(l_Idx).DXCheckPercentileArg.Checked Then
                Dim l_PalTextEdit As PalTextEdit = m_AltParamControls(l_Idx).PalTextEditPercentile
                l_PercentileThresholds(l_Idx) = l_PalTextEdit.Manager().ReadDoubleFromControl()
                ' Rejects NaN, which is what ReadDoubleFromControl is checked for here, and any
                ' value outside the closed range 0 to 1, for example 1.5.
                If Double.IsNaN(l_PercentileThresholds(l_Idx)) OrElse
                    l_PercentileThresholds(l_Idx) < 0 Or l_PercentileThresholds(l_Idx) > 1 Then
                    Context.DisplayFormError(Me, Localizer.Message("InvalidPercentile"), l_PalTextEdit)
                    Return False
                End If
                For l_PrevIdx = 0 To l_Idx - 1
                    If l_PercentileThresholds(l_Idx) = l_PercentileThresholds(l_PrevIdx) Then
                        Context.DisplayFormError(Me, Localizer.Message("DuplicatedPercentile"), l_PalTextEdit)
                        Return False
                    End If
                Next l_PrevIdx
            Else
                ' Unchecked rows hold NaN. NaN never compares equal, so the duplicate test never
                ' matches a standard-argument row.
                l_PercentileThresholds(l_Idx) = Double.NaN
            End If
        Next l_Idx
        Return True
    End Function

    ''' <summary>
    ''' There are three outcomes. If alternate parameters stay off and were never on, the source
    ''' object itself is returned. If they are on, a percentile-based parameterization is built. If
    ''' they are switched off from an alternate mode, a standard-mode parameterization is built.
    ''' </summary>
    Private Function GetUpdatedParameterization() As Main.RiskDistributionParameterization
        If (Not DXCheckUseAltParameters.Checked) And (m_SourceParameterization.AlternateParameterMode = FitLib.AlternateParameterMode.NotUsed) Then
            Return m_SourceParameterization
        Else
            If DXCheckUseAltParameters.Checked Then
                ' One entry per row. Rows that keep a standard argument get NaN, and the others
                ' are read again from the threshold boxes.
                Dim l_Percentiles() As Double = New Double(0 To m_NumAltParameters - 1) {}

                For l_Idx As Int32 = 0 To m_NumAltParameters - 1
                    If m_AltParamControls(l_Idx).DXCheckPercentileArg.Checked Then
                        l_Percentiles(l_Idx) = m_AltParamControls(l_Idx).PalTextEditPercentile.Manager().ReadDoubleFromControl()
                    Else
                        l_Percentiles(l_Idx) = Double.NaN
                    End If
                Next l_Idx

                Dim l_shiftPresent As Boolean = m_SourceParameterization.ShiftExists
                ' When switching from standard mode to an alternate mode that adds a Location row,
                ' the shift is cleared because that row now carries the location. Otherwise the
                ' source's shift flag is kept.
                If m_SourceParameterization.AlternateParameterMode = FitLib.AlternateParameterMode.NotUsed And m_UseExtraLocationParameter Then
                    l_shiftPresent = False
                End If
                Return New Main.RiskDistributionParameterization(m_Context,
                                                                 m_SourceParameterization.ContextCell,
                                                                 m_DistType, l_Percentiles,
                                                                 DXCheckUseCumDescendingPercentiles.Checked,
                                                                 m_SourceParameterization.RiskIsDateMode,
                                                                 m_SourceParameterization.TruncationType,
                                                                 l_shiftPresent)
            Else
                ' When leaving alternate mode, an existing shift is kept. If the source used the
                ' extra location instead, a shift is kept only when the source PDF's minimum lies
                ' farther from zero than 1e-12 times its asymptotic range. For example, with a
                ' range of 100 the limit is 1e-10, so a minimum of 0.5 keeps the shift.
                Dim l_shiftPresent As Boolean = False
                If m_SourceParameterization.ShiftExists Then
                    l_shiftPresent = True
                ElseIf m_SourceParameterization.ExtraLocationParameterInUse Then
                    ' If the sourceParameterization is PDF or CDF defined, AND the source PDF has its min value
                    ' shifted from precisely zero, then we need to maintain the shift when we leave alt parameter mode.
                    l_shiftPresent = (m_SourcePDF IsNot Nothing) AndAlso
                                     (Math.Abs(m_SourcePDF.Minimum.StdValue) > 1.0E-12 * m_SourcePDF.AsymptoticRange)
                End If
                Return New Main.RiskDistributionParameterization(m_Context,
                                                                 m_SourceParameterization.ContextCell,
                                                                 m_DistType, FitLib.AlternateParameterMode.NotUsed,
                                                                 m_SourceParameterization.RiskIsDateMode,
                                                                 m_SourceParameterization.TruncationType,
                                                                 l_shiftPresent)
            End If
        End If
    End Function

    ''' <summary>
    ''' Measures, in screen coordinates, the gap between the bottom of the parameter group and the
    ''' top of the bottom panel, then shrinks the client height so a gap of 5 DPI-scaled pixels
    ''' remains. For example, a 40-pixel gap at scale 1 removes 35 pixels.
    ''' </summary>
    Private Sub AltParameterizationDialog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' If DXGroupParameters.Top is adjusted up or down (by changing AutoSize etc), then the Me.ClientSize.Height
        ' needs adjustment.
        Dim l_AdjHeight As Int32 = DXPanelBottom.PointToScreen(New Point(0, 0)).Y -
            DXGroupParameters.PointToScreen(New Point(0, DXGroupParameters.Height)).Y
        ClientSize = New Size(ClientSize.Width,
                              ClientSize.Height - (l_AdjHeight - CInt(Math.Ceiling(5 * DPIScaleFactor))))
    End Sub

    Private Sub DXCheckUseAltParameters_CheckedChanged(sender As System.Object,
                                                   e As System.EventArgs) Handles DXCheckUseAltParameters.CheckedChanged

        If m_PreventEvents Then Exit Sub

        UpdateDialog()
    End Sub

    Private Sub OptionClickEventHandler(sender As Object, e As System.EventArgs)
        If m_PreventEvents Then Exit Sub

        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Setting DialogResult to None after a failed validation keeps the modal dialog open so the
    ''' user can correct the entry.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As System.EventArgs)
        MyBase.OnHelpClick(sender, e)
        m_Context.DisplayHelp(Main.HelpContext.AltParameterizationDialog)
    End Sub

    ''' <summary>
    ''' The menu is rebuilt each time it opens, so the item's enabled state reflects the current
    ''' check box and complexity.
    ''' </summary>
    Private Sub DXDropDownButtonDefaults_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonDefaults.ShowDropDownControl
        Dim l_PopupMenu As DXPopupMenu = DXDropDownButtonDefaults.DropDownControl
        l_PopupMenu.Items.Clear()
        Dim MenuItemText = Function(p_Key As String) Localizer.MenuItemText(DXDropDownButtonDefaults, p_Key)
        Dim l_SetAsDefaultsEnabled As Boolean = DXCheckUseAltParameters.Checked And Not m_AlternateParameterizationIsComplex
        DXPopupMenuUtil.AddMenuItem(l_PopupMenu, MenuItemText("SetAsDefaults"), AddressOf SetAsDefaults, l_SetAsDefaultsEnabled)
    End Sub

    ''' <summary>
    ''' Validates first, then asks for confirmation, passing DisplayAlertsOffQueryAction.ReturnTrue
    ''' to the query. It then stores the definition string through the same
    ''' UserDefaultAltParameterization property that the constructor reads, so the next time the
    ''' dialog opens for this distribution type it starts from these settings.
    ''' </summary>
    Private Sub SetAsDefaults(sender As Object, e As System.EventArgs)
        If Not ValidateDialog() Then
            Exit Sub
        End If

        ' The family name is requested with AlternateParameterMode.NotUsed, which gives the name
        ' shown in the confirmation message.
        Dim l_DistFamilyName As String = FitLib.PDFGetName(m_SourceParameterization.DistributionType, True, FitLib.AlternateParameterMode.NotUsed)

        If Not m_Context.DisplayAppYesNoQuery(Localizer.Message("ConfirmMakeAlternateParametersDefaults",
                                                                       l_DistFamilyName),
                                                    DisplayAlertsOffQueryAction.ReturnTrue) Then
            Exit Sub
        End If

        Dim l_NewParameterization As Main.RiskDistributionParameterization = GetUpdatedParameterization()
        Main.RiskFunctions.UserDefaultAltParameterization(m_Context, m_DistType, True) = l_NewParameterization.DefinitionString
    End Sub
#End Region

    ''' <summary>
    ''' Holds one row's three controls. Because this is a Structure, the With block on the array
    ''' element in ConfigureAltParamTable writes the element in place. Copying it to a local
    ''' variable before assigning the fields would leave the array entry empty.
    ''' </summary>
    Private Structure AltParamControlCollection
        Public DXCheckStdArg As CheckEdit
        Public DXCheckPercentileArg As CheckEdit
        Public PalTextEditPercentile As PalTextEdit
    End Structure
End Class
