' Builds the ribbon's Fit menu on each call, from the license state, the active cell and the fit
' definitions stored in all open workbooks. ConstructMenu first drops dead definitions, then adds
' the fixed commands. It then appends two capped listings of saved fits, regular ones first and
' batch ones second. GetFitDefinitionSupertipText supplies the tooltip for each listed fit, and
' MAX_NUM_DISPLAYED_FITS limits each listing.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Friend Class FittingMenu

    Public Shared Function ConstructMenu() As DT.Core.GeneralizedMenu
        ' Entries appear in the order they are added, so the optional review command, when
        ' present, sits above every other item.
        Dim compactMenu = New DT.Core.GeneralizedMenu(Globals.g_Context.CreateStringServer(DT.Core.LocalizedStringCategory.RibbonMenu, "RibbonMenu_Fit"))
        ' Flag to check if batch fitting is enabled
        Dim isBatchFitEnabled As Boolean = Globals.g_Context.PackFeatureIsLicensed(PackFeature.Distributions)

        'Remove deadfitdefinitions so they don't appear in the menu
        DistributionFitting.RemoveDeadFitDefinitions()

        ' The review entry is offered only when some edition is licensed and the active cell's
        ' formula text contains a RiskFitDistribution call. Its caption carries the cell's
        ' relative address, and it is enabled only when the Distributions pack is licensed.
        If Not (Globals.g_Context.License.Edition = ProductEdition.None) Then
            If Not (Globals.g_Context.ExcelApplication.ActiveCell Is Nothing) Then
                If (CType(Globals.g_Context.ExcelApplication.ActiveCell.Formula, String)).Contains("RiskFitDistribution(") Then
                    compactMenu.AddCommand(Nothing,
                                           "RiskCommand_ReviewRiskFitDistributionFunction",
                                           compactMenu.StringServer.ResourceString("ReviewRiskFitDistributionFunction_Caption", Globals.g_ExcelApplication.ActiveCell.Address(False, False), Nothing, Nothing),
                                           Nothing,
                                           False,
                                           Globals.g_Context.PackFeatureIsLicensed(PackFeature.Distributions),
                                           True,
                                           False,
                                           "",
                                           Nothing)
                End If
            End If
        End If
        ' The fifth argument is true only when the review command was already added above, since
        ' that is the only earlier root item.
        compactMenu.AddLocalizedCommand(Nothing,
                                        "RiskCommand_NewStandardDistributionFit",
                                        "Fit_Caption",
                                        "Fit_ToolTip",
                                        compactMenu.RootItems.Count > 0,
                                        True,
                                        True,
                                        False,
                                        "",
                                        Nothing,
                                        "")

        Dim batchFitCaption = compactMenu.StringServer.ResourceString("BatchFit_Caption", Nothing, Nothing, Nothing)

        ' Add RD Tag if present.
        Dim batchFitTooltip = compactMenu.StringServer.ResourceString("BatchFit_ToolTip", Nothing, Nothing, Nothing)
        ' The attribution text is appended straight after the tooltip, with no separator added
        ' here.
        batchFitTooltip &= Globals.g_Context.CommonString(CommonString.Attribution, Nothing, Nothing, Nothing)
        ' Add the batch menu as disabled if it is not licensed
        compactMenu.AddCommand(Nothing,
                            "RiskCommand_NewBatchDistributionFit",
                            batchFitCaption,
                            batchFitTooltip,
                            False,
                            isBatchFitEnabled,
                            True,
                            False,
                            "",
                            Nothing)

        compactMenu.AddLocalizedCommand(Nothing,
                                        "RiskCommand_FitManager",
                                        "FitManager_Caption",
                                        "FitManager_ToolTip",
                                        False,
                                        True,
                                        True,
                                        False,
                                        "",
                                        Nothing,
                                        "")

        ' Regular fits are listed only up to the cap, and the heading states when the list is cut.
        ' For example, 20 saved fits give maxDisplayedFits = 16 and the partial-listing heading
        ' with "16" and "20"; 5 fits give 5 and the full-listing heading.
        Dim allNonBatchFits = DistributionFitting.GetFitDefinitionsInAllOpenWorkbooks(False)
        Dim nNonBatchFits = allNonBatchFits.Count
        If nNonBatchFits > 0 Then
            Dim maxDisplayedFits As Int64 = Math.Min(nNonBatchFits, MAX_NUM_DISPLAYED_FITS)

            Dim headingCaption = If(nNonBatchFits > maxDisplayedFits,
                                compactMenu.StringServer.ResourceString("DefinedFitsPartialListing", CStr(maxDisplayedFits), CStr(nNonBatchFits), Nothing),
                                compactMenu.StringServer.ResourceString("DefinedFitsFullListing", Nothing, Nothing, Nothing))
            Dim nTotal As Integer = 0
            compactMenu.AddHeading(Nothing, headingCaption, Nothing, False, True)
            ' The BatchFit test skips any batch definition the lookup returns, and nTotal counts
            ' only added entries, so the cap applies to shown regular fits.
            For Each fitDef As FitDefinition In allNonBatchFits
                If Not fitDef.BatchFit Then
                    ' Ampersands in names are doubled so the menu shows them literally rather than
                    ' as access-key markers. MetaGUID is the parameter that identifies which
                    ' definition the command reopens.
                    compactMenu.AddCommand(Nothing,
                                        "RiskCommand_FitExistingDefinition",
                                        Replace(fitDef.Name, "&", "&&") & "...",
                                        GetFitDefinitionSupertipText(fitDef, compactMenu.StringServer),
                                        False,
                                        True,
                                        True,
                                        False,
                                        fitDef.MetaGUID,
                                        Nothing)
                    nTotal += 1
                    If nTotal >= maxDisplayedFits Then
                        Exit For
                    End If
                End If
            Next
        End If

        ' Batch fits are listed only when the Distributions pack is licensed, which is the same
        ' flag that enables the batch command above.
        If isBatchFitEnabled Then
            Dim allBatchFits = DistributionFitting.GetFitDefinitionsInAllOpenWorkbooks(True)
            Dim nBatchFits = allBatchFits.Count
            If nBatchFits > 0 Then
                Dim maxDisplayedFits As Int64 = Math.Min(nBatchFits, MAX_NUM_DISPLAYED_FITS)
                Dim headingCaption = If(nBatchFits > maxDisplayedFits,
                                    compactMenu.StringServer.ResourceString("DefinedBatchFitsPartialListing", CStr(maxDisplayedFits), CStr(nBatchFits), Nothing),
                                    compactMenu.StringServer.ResourceString("DefinedBatchFitsFullListing", Nothing, Nothing, Nothing))
                Dim nTotal As Integer = 0
                compactMenu.AddHeading(Nothing, headingCaption, Nothing, False, True)
                For Each fitDef As FitDefinition In allBatchFits
                    If fitDef.BatchFit Then
                        compactMenu.AddCommand(Nothing,
                                           "RiskCommand_FitExistingDefinition",
                                           Replace(fitDef.Name, "&", "&&") & "...",
                                           GetFitDefinitionSupertipText(fitDef, compactMenu.StringServer),
                                           False,
                                           True,
                                           True,
                                           False,
                                           fitDef.MetaGUID,
                                           Nothing)

                        nTotal += 1
                        If nTotal >= maxDisplayedFits Then
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        Return compactMenu
    End Function

    ''' <summary>
    ''' The tooltip has the escaped name, then the data range on its own line when one is set, then
    ''' the localized data-type text. A date suffix follows that text when the values are dates.
    ''' </summary>
    Private Shared Function GetFitDefinitionSupertipText(p_FitDefinition As FitDefinition, p_StringServer As DT.Core.StringServer) As String
        Dim supertipText = Replace(p_FitDefinition.Name, "&", "&&")

        If Not (p_FitDefinition.DataRange Is Nothing) Then
            supertipText &= vbCr & DT.XLUtil.XLRange.ToDialogDisplayString(p_FitDefinition.DataRange)
        End If

        supertipText &= vbCrLf & EnumText.FitDataType(Globals.g_Context, p_FitDefinition.DataType, False)

        If p_FitDefinition.ValuesAreDates Then
            supertipText &= " " & p_StringServer.ResourceString("DateSuffix", Nothing, Nothing, Nothing)
        End If

        Return supertipText
    End Function

    ''' <summary>
    ''' Applies separately to the regular and batch listings, so together they show at most 32 fit
    ''' entries.
    ''' </summary>
    Private Const MAX_NUM_DISPLAYED_FITS As Long = 16


End Class
