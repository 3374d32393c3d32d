''' <summary>
''' The popups of the graphing preferences dialog (the dialog itself asks the add-in licence for its pages,
''' so it opens only under a checked-out licence): each reads the preference text, edits it, writes it back.
''' </summary>
Public Class GraphingPreferencesDialogTests

    <Fact>
    Public Sub LegendAndMarkerPopupsEditThePreferenceDefinitions()
        Dim l_Context = NewRiskContext()
        Dim l_Legend As New PalDistLegendStatisticsPopupInfo(l_Context)
        l_Legend.LegendStatisticsDefinition = "{Min,Max,-MeanCI(90),SD,P(10),-P(25),-P(75),-P(90),Cnt}"
        Using l_Popup As New PalDistLegendStatisticsPopupControl(l_Context)
            l_Popup.SetState(l_Legend)
            Assert.True(l_Popup.PalTLPCheckPercentile1.Checked)
            Assert.False(l_Popup.PalTLPCheckMean.Checked)
            l_Popup.PalTLPCheckMean.Checked = True
            l_Popup.PalTLPCheckPercentile2.Checked = True
            l_Popup.GetState(l_Legend)
        End Using
        Assert.Equal("{Min,Max,Mean,-MeanCI(90),SD,P(10),P(25),-P(75),-P(90),Cnt}", l_Legend.LegendStatisticsDefinition)

        Dim l_Markers As New PalDistMarkedValuesPopupInfo(l_Context)
        l_Markers.MarkerDefinition = "{ 2" & vbLf & "Mean" & vbLf & "-Off(1.5)" & vbLf & "X1(3)" & vbLf & "SP}"
        ' Unchanged, the text comes back as it was read.
        Assert.Equal("{ 2" & vbLf & "Mean" & vbLf & "-Off(1.5)" & vbLf & "X1(3)" & vbLf & "SP}", l_Markers.MarkerDefinition)
        Using l_Popup As New PalDistMarkedValuePopupControl(l_Context)
            l_Popup.SetState(l_Markers)
            l_Popup.PalCheckMeanDelta.Checked = True
            l_Popup.GetState(l_Markers)
        End Using
        Assert.Equal("{ 2" & vbLf & "-Min" & vbLf & "-Max" & vbLf & "Mean" & vbLf & "-Mode" & vbLf & "-Med" & vbLf & "Off(1.5)" & vbLf &
                     "-P1(5)" & vbLf & "-P2(95)" & vbLf & "X1(3)" & vbLf & "SP}", l_Markers.MarkerDefinition)
    End Sub

End Class
