' Maps one flat array of doubles onto a sequence of Excel ranges, in the order the ranges were
' added, for both reading cell values and writing them back. AddAdjustableRange builds up the list
' and the running cell total, and that total is the array length that the write checks, so all
' ranges must be added before any read or write. PutValuesIntoModel takes a saved solution from
' the optimization log, writes it through WriteDoubleArray, optionally restores the best-trial
' risk statistic values, and recalculates when Excel is in manual mode. PutValuesIntoModel2 writes
' values supplied by the caller in the same way, without using the log.
Imports System.Collections.Generic
Imports Microsoft.Office.Interop
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil


''' <summary>
''' The object of this class is to consume a given array of double values or produce an array
''' of double values, one for each cell included in a specific Optimization of Adjustable Cell
''' Ranges.  The consumption involves writing the array values into the corresponding
''' cells.  For producing the array, the cell values are read.
''' </summary>
''' <remarks></remarks>
Partial Public Class OptAdjustableCellWriterReader
    Private m_Context As RiskContext

    Private m_Ranges As New List(Of Excel.Range)
    ''' <summary>
    ''' Total cells over all added ranges, counted with CountLarge and narrowed to Integer. It is
    ''' the only size that WriteDoubleArray accepts.
    ''' </summary>
    Private m_CellCount As Integer
    Private m_LogPath As String = ""

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_LogPath As String)
        m_Context = p_Context
        m_LogPath = p_LogPath
    End Sub

    Public Sub AddAdjustableRange(ByVal p_Range As Excel.Range)
        m_Ranges.Add(p_Range)
        m_CellCount += CInt(p_Range.Cells.CountLarge)
    End Sub


    ''' <summary>
    ''' With one range, p_Array is replaced by whatever array the helper reads from that range. With
    ''' several ranges, the values are concatenated in the order the ranges were added. For example,
    ''' ranges of 3 and 2 cells fill indices 0 to 2 and then 3 to 4.
    ''' </summary>
    Public Sub ReadDoubleArray(ByRef p_Array As Double())

        If m_Ranges.Count = 1 Then

            For Each Range In m_Ranges
                p_Array = XLRange.Read1DimensionalDoubleArrayFromRange(Range)
            Next

        Else

            ReDim p_Array(m_CellCount - 1)
            Dim Index As Integer = 0
            Dim rangeCellCount As Integer
            Dim rangeValues As Double()

            For Each Range In m_Ranges

                rangeCellCount = Range.Cells.CountLarge
                rangeValues = XLRange.Read1DimensionalDoubleArrayFromRange(Range)

                For IndexInRange As Integer = 0 To rangeCellCount - 1
                    p_Array(Index) = rangeValues(IndexInRange)
                    Index += 1
                Next
            Next

        End If

    End Sub

    ''' <summary>
    ''' The array length must equal the total cell count, otherwise PalException is thrown before
    ''' any cell is written. With several ranges, each range gets the consecutive slice that starts
    ''' where the previous one ended, mirroring the layout produced by ReadDoubleArray.
    ''' </summary>
    Public Sub WriteDoubleArray(ByRef p_Array As Double())

        If p_Array.Length <> m_CellCount Then
            Throw New Core.PalException("AdjustableCellWriter.WriteDoubleArray, wrong array size")
        End If

        If m_Ranges.Count = 1 Then

            For Each Range In m_Ranges
                XLRange.Write1DimensionalDoubleArrayToRange(Range, p_Array)
            Next

        Else

            Dim Index As Integer = 0
            Dim rangeCellCount As Integer
            Dim rangeValues As Double()

            For Each Range In m_Ranges

                rangeCellCount = Range.Cells.CountLarge
                rangeValues = ArrayUtil.MakeSubArrayOfDoubleArray(p_Array, Index, rangeCellCount)
                XLRange.Write1DimensionalDoubleArrayToRange(Range, rangeValues)
                Index += rangeCellCount

            Next

        End If

    End Sub

    ''' <summary>
    ''' Returns False, leaving the cells unchanged, when no values can be read from the log for the
    ''' requested solution. Otherwise it writes them and returns True.
    ''' </summary>
    Public Function PutValuesIntoModel(ByVal whichValue As OptimizerWhichSolution, ByVal p_ForBestSolutionAlsoUpdateRiskStatisticFunction As Boolean) As Boolean

        '' Note, can have error messages here.

        Dim AdjCellValues As Double() = Nothing

        If OptUtilsGeneral.Log_GetAdjustableCellValuesForBestOriginalLast(m_Context, m_LogPath, whichValue, AdjCellValues) = False Then
            Return False
        End If

        ' Restoring the original values hides the reset command. Putting the best or any other
        ' logged solution into the model shows it.
        If whichValue = OptimizerWhichSolution.Original Then
            m_Context.OptRunInfo.ResetCommandShouldBeShown = False
        Else
            m_Context.OptRunInfo.ResetCommandShouldBeShown = True
        End If

        WriteDoubleArray(AdjCellValues)

        ' Only for the best solution and only when requested: a multi-core run restores the
        ' simulation values of the best trial by number, otherwise the best risk info function
        ' values are restored.
        If p_ForBestSolutionAlsoUpdateRiskStatisticFunction And whichValue = OptimizerWhichSolution.Best Then
            If (m_Context.OptRunInfo.MCoreOptimization) Then
                XLUtil.Dtools.RiskOptMultiCoreRestoreSimulationValuesVB(m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber)
            Else
                XLUtil.Dtools.RiskOptRestoreBestRiskInfoFunctionValuesVB()
            End If
        End If

        '' Test for recalculate.
        If m_Context.ExcelApplication.Calculation = Excel.XlCalculation.xlCalculationManual Then
            m_Context.ExcelApplication.Calculate()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes caller-supplied values directly, with the same size check as WriteDoubleArray and the
    ''' same recalculation in manual mode, but without reading the log or touching the reset command
    ''' flag.
    ''' </summary>
    Public Sub PutValuesIntoModel2(ByVal adjustableCellValues As Double())

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("PutValuesIntoModel2: entering", False)

        '' Note, can have error messages here.

        WriteDoubleArray(adjustableCellValues)

        '' Test for recalculate.
        If m_Context.ExcelApplication.Calculation = Excel.XlCalculation.xlCalculationManual Then
            m_Context.ExcelApplication.Calculate()
        End If

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("PutValuesIntoModel2: exiting", False)

    End Sub

End Class
