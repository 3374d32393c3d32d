' Builds two DevExpress XRTable objects for the optimization report: one lists the optimization
' settings and the other lists cell values. Both functions fill their table between BeginInit and
' EndInit, add rows through GenerateGenericRowVerticalTable or DXCell instances, and return the
' table to the caller. The settings table reads OptimizationSettings from ModelInMemory and reads
' the engine and simulation macros from ModelResults.ReportInformation. Its rows depend on
' constraint solver mode, analysis type and the engine that actually ran. The values table pairs
' each cell label with a value and a number format taken by the same index from parallel lists.
Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Simulation

''' <summary>
'''	The optimization report
''' </summary>
Partial Public Class DXOptimizationReport
    Inherits DXReportObject

    ''' <summary>
    ''' Produces a vertical label/value table with Runtime, Engine and Macros sections. Each boolean
    ''' stopping condition gets a row at level 1. Its detail rows follow at level 2, and only when
    ''' the flag is TRUE, so a maintainer adding a new condition should keep this flag-then-details
    ''' pattern. Flags are written as the literal strings "TRUE" and "FALSE", while labels come from
    ''' GetReportLocalizedString.
    ''' </summary>
    Private Function BuildOptimizationSettingsTable() As XRTable
        Dim tbl As New XRTable()

        With tbl
            ' BeginInit and EndInit bracket every row addition so the table applies its layout
            ' once at the end rather than after each row. Any new row must be added before
            ' EndInit.
            .BeginInit()

            'Table Title
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableTitle_OptimizationSettings")}, New CellType() {CellType.Header}))

            'Table Section - Runtime
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableSection_Runtime")}, New CellType() {CellType.Label}))

            ' Short local alias for the settings object. Every Runtime, EfficientFrontierRuntime,
            ' Engine and Macro value below is read through it, except the mutation-rate check.
            Dim __optSettings As OptOptimizationSettings = ModelInMemory.OptimizationSettings

            ' In constraint solver mode none of the configured trial, time or progress settings
            ' are reported. The Else branch writes fixed FALSE rows instead.
            If Not (m_ConstraintSolverMode) Then

                ' Standard analysis reads the Runtime settings group. Any other analysis type
                ' reads the EfficientFrontierRuntime group, whose properties carry an EF prefix
                ' but have the same row layout.
                If (ModelInMemory.AnalysisType = OptimizerAnalysisType.Standard) Then

                    ' The final argument sets the row level. Top-level flag rows pass 1 and their
                    ' dependent detail rows pass 2.
                    .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_Trials"),
                                If(__optSettings.Runtime.TrialCountStoppingCondition = True, "TRUE", "FALSE")
                                    },
                                    New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 1))

                    ' The trial count is shown only when the trial stopping condition is on, so a
                    ' disabled condition leaves no count row.
                    If __optSettings.Runtime.TrialCountStoppingCondition = True Then
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                    GetReportLocalizedString("TableItem_TrialCount"),
                                    __optSettings.Runtime.TrialCount.ToString()
                                        },
                                        New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                        }, 2))
                    End If

                    .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_Time"),
                                If(__optSettings.Runtime.TimeSpanStoppingCondition = True, "TRUE", "FALSE")
                                    },
                                    New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 1))

                    If __optSettings.Runtime.TimeSpanStoppingCondition = True Then
                        ' Stays empty if TimeSpanUnit matches none of the three cases below, and
                        ' the length row then shows a blank value.
                        Dim strValue As String = ""

                        ' The stored duration is in milliseconds and goes into the milliseconds
                        ' slot of TimeSpan. CInt requires the value to fit in Int32, which is
                        ' about 24.8 days; a larger value raises OverflowException. For example,
                        ' 5400000 ms gives a TimeSpan of 1.5 hours.
                        Dim ts As New TimeSpan(0, 0, 0, 0, CInt(__optSettings.Runtime.TimeSpanInMilliseconds))
                        ' The length is shown in the unit the user chose, not in milliseconds. For
                        ' 5400000 ms, Hours gives "1.5", Minutes gives "90" and Seconds gives
                        ' "5400". The next row then names the unit.
                        Select Case (__optSettings.Runtime.TimeSpanUnit)
                            Case OptimizerTimeSpanUnit.Hours
                                strValue = ts.TotalHours.ToString()
                            Case OptimizerTimeSpanUnit.Minutes
                                strValue = ts.TotalMinutes.ToString()
                            Case OptimizerTimeSpanUnit.Seconds
                                strValue = ts.TotalSeconds.ToString()
                        End Select
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                        GetReportLocalizedString("TableItem_LengthTime"),
                                         strValue
                                    },
                                            New CellType() {
                                        CellType.Label,
                                        CellType.Value
                                            }, 2))

                        ' Names the unit so the bare number in the row above can be read, for
                        ' example "90" next to the display text for minutes.
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                        GetReportLocalizedString("TableItem_TimeUnit"),
                                        OptUtilsGeneral.TimeSpanUnitToDisplayText(Context, __optSettings.Runtime.TimeSpanUnit)
                                        },
                                            New CellType() {
                                        CellType.Label,
                                        CellType.Value
                                            }, 2))

                    End If

                    ' The progress condition has two detail rows when enabled: the maximum change,
                    ' as a percentage or a plain value, and the number of trials it is measured
                    ' over.
                    .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_Progress"),
                                If(__optSettings.Runtime.ProgressStoppingCondition = True, "TRUE", "FALSE")
                                    },
                                    New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 1))
                    ' Only an enabled progress condition adds detail rows. Its maximum-change row
                    ' takes one of two forms, depending on whether the change is stored as a
                    ' percent.
                    If __optSettings.Runtime.ProgressStoppingCondition = True Then
                        ' Chooses the overload that takes object values and per-cell formatters
                        ' for the percent case. The absolute case passes a preformatted string.
                        If __optSettings.Runtime.ProgressMaxChangeIsPercent Then
                            ' The format pattern is built with the current culture's decimal
                            ' separator so it agrees with the local number format. The % in the
                            ' pattern multiplies by 100 on display, so the stored value is divided
                            ' by 100 below. A stored 5 becomes 0.05 and shows as 5.0%.
                            Dim numFormatPercent As New DT.XLUtil.OptimizationNumberFormatter(Context, OptQuantityType.Percent, False, False, "#" & Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator & "0##%")
                            .Rows.Add(GenerateGenericRowVerticalTable(New Object() {
                                        GetReportLocalizedString("TableItem_MaximumChange"),
                                        __optSettings.Runtime.ProgressMaxChange / 100
                                        },
                                            New Galvator.DT.XLUtil.OptimizationNumberFormatter() {Nothing, numFormatPercent},
                                            New CellType() {
                                        CellType.Label,
                                        CellType.Value
                                        }, 2))
                        Else
                            ' An absolute maximum change is turned into text in advance by
                            ' FormatUtil.FormatSimpleValue and placed in the string-only row form.
                            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                    GetReportLocalizedString("TableItem_MaximumChange"),
                                    FormatUtil.FormatSimpleValue(__optSettings.Runtime.ProgressMaxChange, False, Context)
                                    },
                                        New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                        }, 2))
                        End If
                        ' The count of trials over which the progress change is measured, shown as
                        ' a level-2 detail under the progress flag.
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_NumberTrials"),
                                __optSettings.Runtime.ProgressTrialCount.ToString()
                                    },
                                        New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 2))
                    End If

                Else
                    ' Efficient-frontier counterpart of the trials flag. It reads
                    ' EFTrialCountStoppingConditionEnabled from EfficientFrontierRuntime.
                    .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                    GetReportLocalizedString("TableItem_Trials"),
                                    If(__optSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled = True, "TRUE", "FALSE")
                                    },
                                New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                    }, 1))

                    ' Only an enabled efficient-frontier trial condition adds a count row, and
                    ' that count is derived rather than stored.
                    If __optSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled = True Then
                        ' The setting is per constraining value, so the reported total multiplies
                        ' it by the number of initial constraining values. For example, 1000
                        ' trials per value with 5 values reports 5000. A collection with no values
                        ' gives 0.
                        Dim trialCount As Double = __optSettings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue * ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count

                        ' The Double total sits in a String array, so Visual Basic converts it to
                        ' text with the current culture when the array is built.
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                        GetReportLocalizedString("TableItem_TrialCount"),
                                        trialCount
                                    },
                                        New CellType() {
                                        CellType.Label,
                                        CellType.Value
                                        }, 2))
                    End If

                    .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_Time"),
                                If(__optSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = True, "TRUE", "FALSE")
                                    },
                                New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                }, 1))

                    ' Same conversion as the Standard branch, applied to EFTimeSpanInMilliseconds
                    ' and EFTimeSpanUnit.
                    If __optSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = True Then
                        Dim strValue As String = ""

                        ' The same Int32 limit on CInt applies to the efficient-frontier time
                        ' span.
                        Dim ts As New TimeSpan(0, 0, 0, 0, CInt(__optSettings.EfficientFrontierRuntime.EFTimeSpanInMilliseconds))
                        Select Case (__optSettings.EfficientFrontierRuntime.EFTimeSpanUnit)
                            Case OptimizerTimeSpanUnit.Hours
                                strValue = ts.TotalHours.ToString()
                            Case OptimizerTimeSpanUnit.Minutes
                                strValue = ts.TotalMinutes.ToString()
                            Case OptimizerTimeSpanUnit.Seconds
                                strValue = ts.TotalSeconds.ToString()
                        End Select
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                        GetReportLocalizedString("TableItem_LengthTime"),
                                         strValue
                                    },
                                            New CellType() {
                                        CellType.Label,
                                        CellType.Value
                                            }, 2))

                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                        GetReportLocalizedString("TableItem_TimeUnit"),
                                        OptUtilsGeneral.TimeSpanUnitToDisplayText(Context, __optSettings.EfficientFrontierRuntime.EFTimeSpanUnit)
                                        },
                                            New CellType() {
                                        CellType.Label,
                                        CellType.Value
                                            }, 2))
                    End If

                    ' Efficient-frontier progress flag. When enabled, it gets the same
                    ' maximum-change and trial-count detail rows as the Standard branch.
                    .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                            GetReportLocalizedString("TableItem_Progress"),
                                If(__optSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled = True, "TRUE", "FALSE")
                                    },
                                New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                }, 1))
                    ' Only an enabled efficient-frontier progress condition adds the
                    ' maximum-change and trial-count rows.
                    If __optSettings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled = True Then
                        If __optSettings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent Then

                            ' Same culture-aware percent pattern as the Standard branch.
                            ' EFProgressMaxChange is divided by 100 because the % in the pattern
                            ' scales the displayed value back up.
                            Dim numFormatPercent As New DT.XLUtil.OptimizationNumberFormatter(Context, OptQuantityType.Percent, False, False, "#" & Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator & "0##%")
                            .Rows.Add(GenerateGenericRowVerticalTable(New Object() {
                                    GetReportLocalizedString("TableItem_MaximumChange"),
                                    __optSettings.EfficientFrontierRuntime.EFProgressMaxChange / 100
                                    },
                                        New Galvator.DT.XLUtil.OptimizationNumberFormatter() {Nothing, numFormatPercent},
                                        New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                        }, 2))
                        Else

                            ' Formats the absolute efficient-frontier change to text before adding
                            ' the row, just as the Standard branch does inline.
                            Dim __txt As String = FormatUtil.FormatSimpleValue(__optSettings.EfficientFrontierRuntime.EFProgressMaxChange, False, Context)
                            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                    GetReportLocalizedString("TableItem_MaximumChange"),
                                    __txt
                                    },
                                        New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                        }, 2))
                        End If
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_NumberTrials"),
                                __optSettings.EfficientFrontierRuntime.EFProgressTrialCount.ToString()
                                    },
                                        New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 2))
                    End If

                End If
            Else
                ' In solver mode the three flags are written as "FALSE" whatever the stored
                ' settings hold, and no detail rows follow.
                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_Trials"),
                                "FALSE"
                                },
                                New CellType() {
                                CellType.Label,
                                CellType.Value
                                }, 1))

                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_Time"),
                                "FALSE"
                                },
                                New CellType() {
                                CellType.Label,
                                CellType.Value
                                }, 1))
                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_Progress"),
                                "FALSE"
                                },
                                New CellType() {
                                CellType.Label,
                                CellType.Value
                                }, 1))

            End If

            ' This check sits outside the solver-mode branch. Formula and stop-on-error rows
            ' therefore appear for every Standard analysis, including one in constraint solver
            ' mode, and never for other analysis types.
            If (ModelInMemory.AnalysisType = OptimizerAnalysisType.Standard) Then

                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                    GetReportLocalizedString("TableItem_Formula"),
                                    If(__optSettings.Runtime.FormulaStoppingCondition = True, "TRUE", "FALSE")
                                    },
                                    New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                    }, 1))

                ' The formula text is shown only when the formula condition is enabled.
                ' FormulaLocal is the value placed in the cell.
                If __optSettings.Runtime.FormulaStoppingCondition = True Then
                    .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                        GetReportLocalizedString("TableItem_FormulaDefinition"),
                                        __optSettings.Runtime.FormulaLocal
                                        },
                                        New CellType() {
                                        CellType.Label,
                                        CellType.Value
                                        }, 2))
                End If
                ' Stop-on-error is a flag only and has no detail row.
                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                    GetReportLocalizedString("TableItem_StopOnError"),
                                    If(__optSettings.Runtime.StopOnErrors = True, "TRUE", "FALSE")
                                    },
                                    New CellType() {
                                    CellType.Label,
                                    CellType.Value
                                    }, 1))
            End If


            'Table Section - Engine
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableSection_Engine")}, New CellType() {CellType.Label}))

            ' The engine comes from the results report information, which holds the engine that
            ' ran, while its parameters below come from the settings object.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_OptimizationEngine"),
                                OptUtilsGeneral.OptimizationEngineToDisplayString(Context, ModelResults.ReportInformation.RuntimeOptimizationEngine)
                                },
                                 New CellType() {
                                CellType.Label,
                                CellType.Value
                                }, 1))

            ' Genetic-algorithm parameters are listed only when that engine actually ran. Other
            ' engines get just the engine-name row.
            If ModelResults.ReportInformation.RuntimeOptimizationEngine = OptimizerEngine.GeneticAlgorithm Then
                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                            GetReportLocalizedString("TableItem_PopulationSize"),
                            __optSettings.Engine.GAPopulationSize.ToString()
                            },
                            New CellType() {
                                CellType.Label,
                                CellType.Value
                            }, 2))


                ' When the mutation rate is automatic, the shared Automatic string replaces the
                ' numeric rate. Otherwise GAMutationRate is shown through ToString.
                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                    GetReportLocalizedString("TableItem_MutationRate"),
                                    If(ModelInMemory.OptimizationSettings.Engine.GAMutationRateIsAuto = True, Context.CommonString(CommonString.Automatic), __optSettings.Engine.GAMutationRate.ToString())
                                                    },
                            New CellType() {
                                CellType.Label,
                                CellType.Value
                            }, 2))

                ' Crossover rate is always shown as a number because it has no automatic form
                ' here.
                .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_CrossoverRate"),
                                __optSettings.Engine.GACrossoverRate.ToString()
                                },
                            New CellType() {
                                CellType.Label,
                                CellType.Value
                            }, 2))

                ' Only the first selected operator gets the "Operators" label, and the later ones
                ' get an empty label, so they read as a single list under one heading. If no
                ' operator is selected, no operator rows appear.
                Dim showKey As Boolean = True
                ' Checks every OptimizerOperator value in the order Enum.GetValues returns them
                ' and adds one level-0 row for each operator that the engine settings mark as
                ' selected.
                For Each __opForProperty As OptimizerOperator In [Enum].GetValues(GetType(OptimizerOperator))
                    If __optSettings.Engine.GAOperatorIsSelected(__opForProperty) Then
                        Dim _strHeader As String = ""
                        If showKey = True Then
                            _strHeader = "Operators"
                            showKey = False
                        End If
                        .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                            _strHeader,
                            OptUtilsGeneral.OperatorToDisplayString(Context, __opForProperty)
                                    },
                            New CellType() {
                                CellType.Label,
                                CellType.Value
                            }, 0))
                    End If
                Next


            End If

            'Table Section - Macros
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {GetReportLocalizedString("TableSection_Macros")}, New CellType() {CellType.Label}))

            ' Each macro row shows the macro name when the matching Enabled flag is set, and the
            ' shared None string otherwise. Start, after-storage and finish macros come from the
            ' optimization settings.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_AtStartOptimization"),
                                If(__optSettings.Macro.StartMacroEnabled, __optSettings.Macro.StartMacro, Context.CommonString(CommonString.None))
                                    },
                                    New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 1))

            ' The before and after simulation and recalculation macros come from the results
            ' report information, not from OptimizationSettings, and use the same Enabled-or-None
            ' rule.
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_BeforeSimulation"),
                                If(ModelResults.ReportInformation.Simulation_MacroBeforeSimulationEnabled, ModelResults.ReportInformation.Simulation_MacroBeforeSimulation, Context.CommonString(CommonString.None))
                                    },
                                    New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 1))

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_BeforeRecalculation"),
                                If(ModelResults.ReportInformation.Simulation_MacroBeforeRecalculationEnabled, ModelResults.ReportInformation.Simulation_MacroBeforeRecalculation, Context.CommonString(CommonString.None))
                                    },
                                New CellType() {
                                CellType.Label,
                                CellType.Value
                                }, 1))

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_AfterRecalculation"),
                                If(ModelResults.ReportInformation.Simulation_MacroAfterRecalculationEnabled, ModelResults.ReportInformation.Simulation_MacroAfterRecalculation, Context.CommonString(CommonString.None))
                                    },
                                New CellType() {
                                CellType.Label,
                                CellType.Value
                                }, 1))

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_AfterSimulation"),
                                If(ModelResults.ReportInformation.Simulation_MacroAfterSimulationEnabled, ModelResults.ReportInformation.Simulation_MacroAfterSimulation, Context.CommonString(CommonString.None))
                                    },
                                New CellType() {
                                CellType.Label,
                                CellType.Value
                                }, 1))

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_AfterStoringOutput"),
                                If(__optSettings.Macro.AfterStorageMacroEnabled, __optSettings.Macro.AfterStorageMacro, Context.CommonString(CommonString.None))
                                    },
                                    New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 1))

            .Rows.Add(GenerateGenericRowVerticalTable(New String() {
                                GetReportLocalizedString("TableItem_AtEndOptimization"),
                                If(__optSettings.Macro.FinishMacroEnabled, __optSettings.Macro.FinishMacro, Context.CommonString(CommonString.None))
                                    },
                                    New CellType() {
                                CellType.Label,
                                CellType.Value
                                    }, 1))

            ' Ends the initialization started at BeginInit so the table lays out all the rows
            ' added above.
            .EndInit()
        End With
        ' The caller owns the finished table and places it in the report.
        Return tbl
    End Function

    ''' <summary>
    ''' Builds a two-column table of cell labels and values. Simple-constraint defining cells come
    ''' first, then adjustable cells with their min/max values. Each value cell carries its own XLSX
    ''' number format, so exported values keep their workbook format.
    ''' </summary>
    Private Function BuildAdjustableCellsValuesTable() As XRTable
        Dim tbl As New XRTable()

        With tbl
            .BeginInit()

            'Table Title
            .Rows.Add(GenerateGenericRowVerticalTable(New String() {"|Opt_Comment_Placeholder", GetReportLocalizedString("TableTitle_CellValue")},
                            New CellType() {CellType.Header, CellType.Header}))

            ' Index into the parallel value and format lists. It must advance once per dictionary
            ' entry to stay aligned with SimpleConstraintDefiningCells.
            Dim i As Integer = 0

            ' Set only before the second loop, which reads through ModelInMemory.Results rather
            ' than ModelResults.
            Dim resultDetails As OptReportInformation

            ' Dictionary order drives the rows. SimpleConstraintDefiningValues and the
            ' format-string list must hold entries in the same order and be at least as long, or
            ' the indexed reads fail.
            For Each kvp As KeyValuePair(Of String, String) In ModelResults.ReportInformation.SimpleConstraintDefiningCells
                Dim rw As New XRTableRow
                ' The row is added to the table before it is filled. This works because it is the
                ' same row object whose cells are added below.
                .Rows.Add(rw)

                Dim xrc1 As DXCell = New DXCell(CellType.Label)
                ' The label is the entry's Value, not its Key.
                xrc1.Text = kvp.Value
                Dim xrc2 As DXCell = New DXCell(CellType.Value)
                ' The raw value is stored rather than text, so the cell's XLSX format string below
                ' controls how it displays and exports.
                xrc2.Value = ModelResults.ReportInformation.SimpleConstraintDefiningValues(i)
                xrc2.XlsxFormatString = ModelResults.ReportInformation.SimpleConstraintDefiningCellNumFormatStringsLocal(i)
                ' Values are right-aligned in both loops so numbers line up in the value column.
                xrc2.TextAlignment = TextAlignment.MiddleRight
                rw.Cells.AddRange(New XRControl() {xrc1, xrc2})
                ' Advances the shared index so the next dictionary entry reads the next value and
                ' format.
                i += 1
            Next

            ' The adjustable-cell lists come from this report information. The loop below resets
            ' i, so the count from the first loop does not carry over.
            resultDetails = ModelInMemory.Results.ReportInformation

            ' Count of the cell-name list sets the row count. The value and format lists are
            ' indexed the same way and must be at least as long. An empty list adds no rows.
            For i = 0 To resultDetails.AdjustableCellMinMaxCells.Count - 1
                Dim rw As New XRTableRow

                Dim xrc1 As DXCell = New DXCell(CellType.Label)
                xrc1.Text = resultDetails.AdjustableCellMinMaxCells(i)
                Dim xrc2 As DXCell = New DXCell(CellType.Value)
                ' CDbl converts each min/max value to Double before it is assigned. A value that
                ' cannot be converted raises InvalidCastException.
                xrc2.Value = CDbl(resultDetails.AdjustableCellMinMaxValues(i))
                ' Uses the cell's own local number format, so each row can show a different
                ' format.
                xrc2.XlsxFormatString = resultDetails.AdjustableCellMinMaxCellNumFormatStringsLocal(i)
                xrc2.TextAlignment = TextAlignment.MiddleRight

                rw.Cells.AddRange(New XRControl() {xrc1, xrc2})

                ' Adds the filled row to the table. The qualified tbl.Rows is the same collection
                ' as .Rows inside the With block.
                tbl.Rows.Add(rw)

            Next

            ' Completes initialization only after both loops have added their rows.
            .EndInit()
        End With

        ' Returns the table with the title row, then the constraint-defining rows, then the
        ' adjustable-cell rows.
        Return tbl

    End Function
End Class
