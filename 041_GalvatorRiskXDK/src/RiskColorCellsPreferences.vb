Option Explicit On
Option Strict On

Imports System
Imports System.Drawing
Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting
Imports Galvator.Risk.Graphing
Imports Galvator.Risk.Simulation
Imports Galvator.Risk.Optimizer
Imports Galvator.DT.Core
Imports System.Runtime.InteropServices

''' <summary>
'''   Contains the Color Cells properties and methods.
''' </summary>
''' <threadsafety static="true" instance="false"/>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskColorCellsPreferences
    ''' <summary>
    '''   Constructor for each property in the "Cell Formatting" preferences.
    ''' </summary>
    ''' <remarks>
    '''   Remark for the Friend Sub New Method CellFormattingPreferences.
    ''' </remarks>
    Friend Sub New()
    End Sub

    ''' <summary>
    '''   Determines the "Input" color as specified in "Cell Formatting" preferences.
    ''' </summary>
    Public Property InputColor() As Color
        Get
            ' Preferences are fetched from the application on every access, so nothing is
            ' cached in this object.
            Return ApplicationCellformattingPreferences.InputColor
        End Get
        Set(ByVal Value As Color)
            ApplicationCellformattingPreferences.InputColor = Value
        End Set
    End Property

    ''' <summary>
    '''   Determines the "Output" color as specified in "Cell Formatting" preferences.
    ''' </summary>
    Public Property OutputColor() As Color
        Get
            Return ApplicationCellformattingPreferences.OutputColor
        End Get
        Set(ByVal Value As Color)
            ApplicationCellformattingPreferences.OutputColor = Value
        End Set
    End Property

    ''' <summary>
    '''   Determines the "Statistics" color as specified in "Cell Formatting" preferences.
    ''' </summary>
    Public Property StatisticColor() As Color
        Get
            Return ApplicationCellformattingPreferences.StatisticColor
        End Get
        Set(ByVal Value As Color)
            ApplicationCellformattingPreferences.StatisticColor = Value
        End Set
    End Property

    ''' <summary>
    '''   Determines the "Optimizer Variable" color as specified in "Cell Formatting" preferences.
    ''' </summary>
    Public Property OptimizerVariableColor() As Color
        Get
            Return ApplicationCellformattingPreferences.OptimizerVariableColor
        End Get
        Set(ByVal Value As Color)
            ApplicationCellformattingPreferences.OptimizerVariableColor = Value
        End Set
    End Property

    ''' <summary>
    '''   Toggles enabling the color cell operation as specified in "Cell Formatting" preferences.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            Return ApplicationCellformattingPreferences.Enabled
        End Get
        Set(ByVal Value As Boolean)
            ApplicationCellformattingPreferences.Enabled = Value
        End Set
    End Property

    ''' <summary>
    '''   Determines the cell formatting style as specified in "Cell Formatting" preferences. Possible
    '''   values are None, Borders, Shading, and Shading+Font Color.
    ''' </summary>
    Public Property CellFormattingStyle() As RiskCellFormattingStyle
        Get
            ' The internal style is mapped to the public enum by member name. Both enums must
            ' keep matching names, or Enum.Parse throws ArgumentException.
            Return DirectCast([Enum].Parse(GetType(RiskCellFormattingStyle), ApplicationCellformattingPreferences.Style.ToString()), RiskCellFormattingStyle)
        End Get
        Set(ByVal Value As RiskCellFormattingStyle)
            ' The value is validated before the name-based conversion, and the returned value
            ' replaces the argument.
            Value = CheckEnumeration.CellFormattingStyle(Value, "CellFormattingStyle")
            ' Same name-based mapping in the other direction, into the internal
            ' CellFormattingStyle enum.
            ApplicationCellformattingPreferences.Style = DirectCast([Enum].Parse(GetType(Galvator.Risk.Main.CellFormattingStyle), Value.ToString()), Galvator.Risk.Main.CellFormattingStyle)
        End Set
    End Property

    ''' <summary>
    '''   Determines the number of cells that can be concurrently color formatted as specified in
    '''   "Cell Formatting" preferences. Valid values range from one to 100,000 cells.
    ''' </summary>
    Public Property MaxCells() As Integer
        Get
            Return ApplicationCellformattingPreferences.MaxCount
        End Get
        Set(ByVal Value As Integer)
            ' Bounds are inclusive: 1 and 100000 are accepted, while 0 and 100001 throw. The
            ' exception type is InvalidOperationException, not ArgumentOutOfRangeException.
            If Value < 1 Or Value > 100000 Then
                ' The limit is formatted with the current culture, for example "100,000" under
                ' en-US.
                Throw New InvalidOperationException("The value must be between 1 and " & 100000.ToString("n0") & ".")
            End If

            ' Stored only after the range check, so a rejected value leaves the previous count
            ' in place.
            ApplicationCellformattingPreferences.MaxCount = Value
        End Set
    End Property

    ''' <summary>
    '''   Applies the Experimental "Cell Formatting" preference property changes.
    ''' </summary>
    ''' <threadsafety static="false"/>
    ''' <remarks>
    '''   Experimental feature. The use of the "ApplyChanges" method is unsupported.
    ''' </remarks>
    Public Sub ApplyChanges()
        ' None of the property setters in this class call Update. This method is the only
        ' place here that does.
        Globals.g_Application.ExcelInterface.Update(True, True, False)
    End Sub

    ''' <summary>
    '''   Used internally by the XDK. Do not call or reference this method in your code.
    ''' </summary>
    ''' <remarks>
    '''   As of @RISK 5.5, obsolete property - is reserved for future use.
    ''' </remarks>
    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    ''' <summary>
    '''   Used internally by the XDK. Do not call this method in your code.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode
    End Function

    ''' <summary>
    '''   Used internally by the XDK. Do not call or reference this method in your code.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>
    '''   Provides access to the application cell formatting preferences.
    ''' </summary>
    ''' <returns>
    '''   Returns the preferences cell formatting values.
    ''' </returns>
    Private ReadOnly Property ApplicationCellformattingPreferences() As CellFormattingPreferences
        Get
            ' Requires Globals.g_Application to be set before any property is used. It is read
            ' on every call.
            Dim l_Application As RiskApplication = Globals.g_Application
            Return l_Application.Preferences.CellFormatting
        End Get
    End Property
End Class
