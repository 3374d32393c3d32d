Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports System.ComponentModel

''' <summary>
''' Drop-down editor whose popup (PalDistMarkedValuePopupControl) picks the values marked on distribution
''' graphs.
''' </summary>
<ToolboxItem(True)>
Public Class PalDistMarkedValuesPopupEditor
    Inherits PalDistPopupEditor(Of PalDistMarkedValuesPopupInfo, PalDistMarkedValuePopupControl)

    ''' <summary>
    ''' Called once, from the base editor's Initialize; the info it returns is kept and reused for
    ''' every opening of the popup.
    ''' </summary>
    Protected Overrides Function NewInfo(p_Context As RiskContext) As PalDistMarkedValuesPopupInfo
        Return New PalDistMarkedValuesPopupInfo(p_Context)
    End Function

    Protected Overrides Function NewPopupControl(p_Context As RiskContext) As PalDistMarkedValuePopupControl
        Return New PalDistMarkedValuePopupControl(p_Context)
    End Function

    ''' <summary>
    ''' The base editor calls this on each new popup control right after building it, so the
    ''' control's entries always come from the info and never from an earlier popup.
    ''' </summary>
    Protected Overrides Sub SetState(p_Control As PalDistMarkedValuePopupControl, p_Info As PalDistMarkedValuesPopupInfo)
        p_Control.SetState(p_Info)
    End Sub

    ''' <summary>
    ''' When the control refuses its entries, this returns False before reading anything, so the
    ''' info keeps its previous values and the base editor leaves the popup open.
    ''' </summary>
    Protected Overrides Function GetState(p_Control As PalDistMarkedValuePopupControl, p_Info As PalDistMarkedValuesPopupInfo) As Boolean
        If Not p_Control.ValidatePopup() Then Return False
        p_Control.GetState(p_Info)
        Return True
    End Function

    Protected Overrides Function DisplayText(p_Info As PalDistMarkedValuesPopupInfo) As String
        Return p_Info.DisplayText
    End Function
End Class

''' <summary>
''' The values marked on distribution graphs, as PalDistMarkedValuePopupControl edits them. Percentiles are
''' percentages (95 means 95%), MeanDeltaValue is in standard deviations. MarkerDefinition is the graph's
''' marker definition text: "{ n" then one line per marker ("Min", "-Max", "Off(1)", "P1(5)", "SP"), then "}".
''' </summary>
Public Class PalDistMarkedValuesPopupInfo
    ''' <summary>
    ''' Used only by DisplayText, to get the localized statistic names.
    ''' </summary>
    Private m_Context As RiskContext
    ' The text last assigned, and the text the fields built from it give; while they match it is returned unchanged.
    Private m_Definition As String
    Private m_ReadText As String
    ' Lines of markers this popup does not edit (the X1 to X4 value markers), written back as read.
    Private m_OtherLines As New List(Of String)

    ''' <summary>
    ''' Read from the first definition line with Val, so " 2" gives 2 and text that is not a number
    ''' gives 0. It is written back with Str, which puts a space before a non-negative number, so 1
    ''' becomes " 1" and the text starts "{ 1".
    ''' </summary>
    Public NumMarkedCurves As Integer
    Public Minimum, Maximum, Mean, Mode, Median, MeanDelta, Percentile1, Percentile2, SplicePoint As Boolean
    Public MeanDeltaValue, Percentile1Value, Percentile2Value As Double

    ''' <summary>
    ''' Because the setter parses the automatic text into the defaults and records their rebuilt
    ''' form, the getter returns the automatic text as it is until a field is changed.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext)
        m_Context = p_Context
        MarkerDefinition = GraphingPreferences.AUTOMATIC_TEXT
    End Sub

    Public Property MarkerDefinition As String
        Get
            ' Example: assigning "{1" LF "Mean}" stores the rebuilt form "{ 1" LF "-Min" LF "-Max"
            ' LF "Mean" ... "SP}". Reading it back gives "{1" LF "Mean}" until, say, Mode is set
            ' True; after that it gives the rebuilt text.
            Dim l_Text As String = BuildDefinition()
            If l_Text = m_ReadText Then Return m_Definition
            Return l_Text
        End Get
        Set(ByVal value As String)
            m_Definition = value
            ' The distribution graph's defaults: one marked curve, only the splice point, mean +/- 1 SD, 5% and 95%.
            Minimum = False : Maximum = False : Mean = False : Mode = False : Median = False
            MeanDelta = False : Percentile1 = False : Percentile2 = False : SplicePoint = True
            MeanDeltaValue = 1 : Percentile1Value = 5 : Percentile2Value = 95
            ' Cleared so that assigning a new definition does not pile its unknown lines onto
            ' those of the last one.
            m_OtherLines.Clear()
            ' The comparison trims the text and ignores case. The automatic text becomes "{1}":
            ' one marked curve and only the defaults.
            If StrComp(Trim(value), GraphingPreferences.AUTOMATIC_TEXT, CompareMethod.Text) = 0 Then value = "{1}"
            ' All outer braces are stripped before splitting on line feeds only. Element 0 is the
            ' curve count and each later element is one marker line.
            Dim l_Lines() As String = value.Trim().Trim("{"c, "}"c).Split(ControlChars.Lf)
            NumMarkedCurves = CInt(Val(l_Lines(0)))
            For l_Index As Integer = 1 To l_Lines.Length - 1
                Dim l_Line As String = Trim(l_Lines(l_Index))
                If l_Line = "" Then Continue For
                ' A leading "-" means the marker is listed but switched off. Its value, if any, is
                ' still read.
                Dim l_On As Boolean = Not l_Line.StartsWith("-")
                Dim l_Name As String = l_Line.TrimStart("-"c), l_Value As Double = Double.NaN
                ' For "P1(5)" the value is 5, parsed as invariant text, and the name is "P1". A
                ' name without a bracket keeps NaN.
                If l_Name.Contains("(") Then
                    l_Value = StringUtil.InvariantTextToDouble(l_Name.Substring(l_Name.IndexOf("("c) + 1).TrimEnd(")"c))
                    l_Name = l_Name.Substring(0, l_Name.IndexOf("("c))
                End If
                Select Case l_Name
                    Case "Min" : Minimum = l_On
                    Case "Max" : Maximum = l_On
                    Case "Mean" : Mean = l_On
                    Case "Mode" : Mode = l_On
                    Case "Med" : Median = l_On
                    Case "SP" : SplicePoint = l_On
                    ' NaN means the line carried no value, so the default or earlier value stays.
                    ' "-Off(2)" switches the marker off but still sets MeanDeltaValue to 2.
                    Case "Off" : MeanDelta = l_On : If Not Double.IsNaN(l_Value) Then MeanDeltaValue = l_Value
                    Case "P1" : Percentile1 = l_On : If Not Double.IsNaN(l_Value) Then Percentile1Value = l_Value
                    Case "P2" : Percentile2 = l_On : If Not Double.IsNaN(l_Value) Then Percentile2Value = l_Value
                    ' The whole line is kept, including any "-" and bracketed value.
                    ' BuildDefinition writes these lines between P2 and SP.
                    Case Else : m_OtherLines.Add(l_Line)
                End Select
            Next
            ' Built from the fields just parsed, so the getter can tell whether anything has
            ' changed since.
            m_ReadText = BuildDefinition()
        End Set
    End Property

    ''' <summary>
    ''' Writes every known marker in a fixed order, switched-off ones with "-", so equal field
    ''' values always give the same text. The defaults give "{ 1" LF "-Min" LF "-Max" LF "-Mean" LF
    ''' "-Mode" LF "-Med" LF "-Off(1)" LF "-P1(5)" LF "-P2(95)" LF "SP}".
    ''' </summary>
    Private Function BuildDefinition() As String
        Dim l_Text As String = Str(NumMarkedCurves)
        Dim l_Add = Sub(p_On As Boolean, p_Name As String, p_Value As Double)
                        l_Text &= ControlChars.Lf & If(p_On, "", "-") & p_Name
                        ' Values are rounded to 5 decimals and written as invariant text, so the
                        ' setter's parse reads them back in any culture.
                        If Not Double.IsNaN(p_Value) Then l_Text &= "(" & StringUtil.DoubleToInvariantText(Math.Round(p_Value, 5)) & ")"
                    End Sub
        l_Add(Minimum, "Min", Double.NaN) : l_Add(Maximum, "Max", Double.NaN) : l_Add(Mean, "Mean", Double.NaN)
        l_Add(Mode, "Mode", Double.NaN) : l_Add(Median, "Med", Double.NaN) : l_Add(MeanDelta, "Off", MeanDeltaValue)
        l_Add(Percentile1, "P1", Percentile1Value) : l_Add(Percentile2, "P2", Percentile2Value)
        For Each l_Line As String In m_OtherLines
            l_Text &= ControlChars.Lf & l_Line
        Next
        l_Add(SplicePoint, "SP", Double.NaN)
        Return "{" & l_Text & "}"
    End Function

    ''' <summary>
    ''' The marked values by name, as the editor displays them.
    ''' </summary>
    Public ReadOnly Property DisplayText As String
        Get
            ' Only switched-on markers are listed, in a fixed order. The splice point and the
            ' other lines never appear, so the text is empty when only SP is on. The numbers are
            ' joined using the current culture.
            Dim l_Names As New List(Of String)
            Dim l_Stat = Sub(p_On As Boolean, p_Stat As DistributionStatistic, p_Suffix As String)
                             If p_On Then l_Names.Add(EnumText.DistributionStatistic(m_Context, p_Stat) & p_Suffix)
                         End Sub
            l_Stat(Minimum, DistributionStatistic.Minimum, "") : l_Stat(Maximum, DistributionStatistic.Maximum, "")
            l_Stat(Mean, DistributionStatistic.Mean, "") : l_Stat(Mode, DistributionStatistic.Mode, "")
            l_Stat(Median, DistributionStatistic.Median, "")
            l_Stat(MeanDelta, DistributionStatistic.Mean, " +/- " & MeanDeltaValue & " " & EnumText.DistributionStatistic(m_Context, DistributionStatistic.StdDeviation))
            l_Stat(Percentile1, DistributionStatistic.Percentile, " " & Percentile1Value & "%")
            l_Stat(Percentile2, DistributionStatistic.Percentile, " " & Percentile2Value & "%")
            Return String.Join(", ", l_Names)
        End Get
    End Property
End Class
