' Builds an Excel-backed data set for the Data Viewer from a late-bound list of variables, in one
' of two modes chosen by the first variable's Stacked flag. In stacked mode, each variable gets
' its own native snapshot built from its cell values, and MakeDataSnapshot, suppression and
' correlation take the stacked branch. Otherwise, all variables are copied into one matrix that
' becomes a native data proxy, and the base class handles them. In both modes one DataVariable per
' list item is added, indexed from zero in list order. WindowController, also here, is the base
' for the add-in's modeless windows and shares one window manager among them.
Option Explicit On

Imports System.Runtime.InteropServices
Imports Galvator.DT
Imports Galvator.DT.DataViewer
Imports Galvator.DT.XLUtil


Public Class StatToolsDataSet
    Inherits ExcelDataSet


    ''' <summary>
    ''' Only the first variable's flag is read, and it decides the branch taken by every override
    ''' for all variables.
    ''' </summary>
    Private m_Stacked As Boolean

    ''' <summary>
    ''' One native snapshot handle per variable in stacked mode, at list position minus one; it
    ''' stays empty otherwise.
    ''' </summary>
    Private m_StackedDataSnapshotHandles() As Long = New Long() {}


    Public Sub New(ByVal p_VariableList As Object,
                   ByVal p_ExclusionMode As Galvator.DT.XLUtil.DataExclusionMode,
                   ByVal p_CorrelationCalculationMethod As Galvator.DT.XLUtil.CorrelationCalculationMethod,
                   Optional ByVal p_MaximumCacheSize As Integer = 25)

        ' The list is 1-based and read late-bound; the third base argument is true only for
        ' non-stacked data, which takes the matrix path below.
        MyBase.New(p_ExclusionMode, p_CorrelationCalculationMethod, Not (p_VariableList.Item(1).Stacked), p_MaximumCacheSize)

        Try
            m_DisplayName = p_VariableList.Item(1).DataSet.Name

            m_Stacked = p_VariableList.Item(1).Stacked

            Dim DataArray(0) As Double

            If m_Stacked Then

                ' Zero-based handles: a list of 4 variables fills indices 0 to 3, the same indices
                ' given to the DataVariables made below.
                ReDim m_StackedDataSnapshotHandles(p_VariableList.Count - 1)

                Dim VariableIndex As Integer
                For VariableIndex = 1 To p_VariableList.Count

                    p_VariableList.Item(VariableIndex).GetCellValuesAsNumbersNet(0,
                                                                                 Me.dblExcelErrNullCode,
                                                                                 DataArray)

                    ' Each snapshot is built from that variable's values alone, so stacked mode
                    ' needs no shared matrix.
                    m_StackedDataSnapshotHandles(VariableIndex - 1) =
                        Core.RskLib.RSK7_SimResultsSnapshotCreateFromArrayNet(g_StatTools.Utilities.DtoolsHVars,
                                                                              DataArray,
                                                                              -1,
                                                                              0)

                Next VariableIndex


            Else

                Dim NumberOfCellsInStackedVariable As Integer
                ' The row count comes from the first variable only; every variable then fills
                ' exactly that many rows.
                NumberOfCellsInStackedVariable = p_VariableList.Item(1).CountCells(0)

                Dim DataMatrix As Double(,)
                ' Example: 3 variables with 50 cells in the first give a 50 by 3 matrix, with the
                ' second variable copied into column 1.
                ReDim DataMatrix(NumberOfCellsInStackedVariable - 1, p_VariableList.Count - 1)

                Dim VariableIndex As Integer
                For VariableIndex = 1 To p_VariableList.Count

                    p_VariableList.Item(VariableIndex).GetCellValuesAsNumbersNet(0,
                                                                                 Me.dblExcelErrNullCode,
                                                                                 DataArray)
                    Dim CellIndex As Integer
                    For CellIndex = 0 To NumberOfCellsInStackedVariable - 1

                        DataMatrix(CellIndex, VariableIndex - 1) = DataArray(CellIndex)

                    Next CellIndex

                Next VariableIndex

                m_DtoolsHandle = Dtools.MakeDataProxyFromMatrix(DataMatrix,
                                                                ExcelVariableLayout.Columns,
                                                                p_ExclusionMode,
                                                                p_CorrelationCalculationMethod)

                ' A zero handle means no proxy was made, so construction stops with an exception
                ' instead of leaving the data set without data.
                If m_DtoolsHandle = IntPtr.Zero Then

                    Throw New NullReferenceException("DataProxy")

                End If

            End If

            Dim VariableIndex2 As Integer
            For VariableIndex2 = 1 To p_VariableList.Count

                Dim VariableRow = p_VariableList.Item(VariableIndex2)

                Dim VariableName As String = VariableRow.Name

                'Handle stacked variable displayed without its paired categorical variable
                Dim VariableShortGUID As String
                ' Stacked names join category GUID, value GUID and variable name, e.g. A_B_Sales,
                ' so each variable from the same stacked pair gets its own identifier.
                If m_Stacked Then

                    VariableShortGUID = VariableRow.StackedCategoryVariable.GUID & "_" &
                                        VariableRow.StackedValueVariable.GUID & "_" &
                                        VariableRow.Name
                Else

                    VariableShortGUID = VariableRow.GUID

                End If

                Dim VariableNumberFormat As String = VariableRow.NumberFormatExcelCode

                ' The index is the zero-based list position, the same index later passed to
                ' MakeDataSnapshot and the other overrides.
                Dim DataVariable As New DataVariable(Me,
                                                     VariableIndex2 - 1,
                                                     VariableName,
                                                     VariableNumberFormat,
                                                     VariableShortGUID)

                InnerList.Add(DataVariable)
            Next VariableIndex2

        Catch ex As Exception

            ' Any failure leaves the constructor through this rethrow, so no partly built data set
            ' is returned to the caller.
            Throw ex

        End Try

    End Sub

    Protected Overrides Function MakeDataSnapshot(ByVal p_VariableIndex As Integer) As Native.DataSnapshot

        Dim DataSnapshot As Native.DataSnapshot

        'Stacked variables use a special pseudo-results snapshot. Other variables are handled normally
        If m_Stacked Then
            ' Wraps the stored handle; the index must lie within the handle array filled in the
            ' constructor.
            Dim DataSnapshotHandle As Long = m_StackedDataSnapshotHandles(p_VariableIndex)
            DataSnapshot = New Native.DataSnapshot(DataSnapshotHandle)
        Else
            DataSnapshot = MyBase.MakeDataSnapshot(p_VariableIndex)
        End If

        Return DataSnapshot

    End Function


    Public Overrides Function GetCorrelationCoefficient(ByVal p_VariableIndex1 As Integer,
                                                        ByVal p_VariableIndex2 As Integer) As Double

        If m_Stacked Then

            ' Stacked mode reports 0 for every pair, because no matrix proxy is built in that
            ' mode.
            Return 0.0

        Else

            Return MyBase.GetCorrelationCoefficient(p_VariableIndex1, p_VariableIndex2)

        End If

    End Function

    Protected Overrides Function VariableShouldBeSuppressed(ByVal p_VariableIndex As Integer) As Boolean

        ' Builds a new snapshot wrapper on each call and suppresses the variable when that
        ' snapshot holds no data.
        If m_Stacked Then

            'If all values are error or null then suppress the variable
            Return MakeDataSnapshot(p_VariableIndex).Data.Length = 0

        Else

            Return MyBase.VariableShouldBeSuppressed(p_VariableIndex)

        End If

    End Function

#Region "Private method to return a double value that is the Excel error double value for #Null! error"

    ''' <summary>
    ''' Returns the double whose bit pattern is the fixed byte array, read by BitConverter in the
    ''' machine's byte order; the constructor passes it to every GetCellValuesAsNumbersNet call.
    ''' </summary>
    Private Function dblExcelErrNullCode() As Double

        Dim bytes() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &HF8, &H7F}

        Return BitConverter.ToDouble(bytes, 0)

    End Function

#End Region

    Public ReadOnly Property Stacked As Boolean
        Get
            Return m_Stacked
        End Get
    End Property

End Class

''' <summary>
''' Base for the add-in's modeless window controllers; every instance registers with the one shared
''' WindowManager, and each window chooses whether position memory is used.
''' </summary>
Friend Class WindowController
    Inherits AddinModelessWindowController

    Private m_RespectWindowDefaultSizeApplicationSetting As Boolean

    ''' <summary>The add-in's open modeless windows and their remembered positions.</summary>
    Friend Shared ReadOnly WindowManager As New AddinWindowManager

    Public Sub New(ByVal p_Form As CoreUI.GalvatorForm, ByVal p_RespectWindowDefaultSizeApplicationSetting As Boolean, ByVal p_UsesPositionMemory As Boolean)
        MyBase.New(g_Context, p_Form, WindowManager, p_UsesPositionMemory)
        m_RespectWindowDefaultSizeApplicationSetting = p_RespectWindowDefaultSizeApplicationSetting
    End Sub

    Protected Overrides ReadOnly Property DefaultFormPosition() As CoreUI.FormPosition

        Get

            Dim DefaultScaleFactorForSmallScreens As Double = 1.0

            ' Default placement is taken relative to Excel's main window handle, with a scale
            ' factor of 1.0 for small screens.
            Return New CoreUI.FormPosition(g_Context.ExcelHwnd, DefaultScaleFactorForSmallScreens)

        End Get

    End Property

End Class
