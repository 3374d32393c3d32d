Option Explicit On
Option Strict On

Imports System
Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting
Imports Galvator.Risk.Graphing
Imports Galvator.Risk.Simulation
Imports Galvator.Risk.Optimizer
Imports Galvator.DT.Core
Imports System.Runtime.InteropServices

''' <summary>
'''   Holds the properties of the general preference group.
''' </summary>
''' <threadsafety static="true" instance="false"/>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskGeneralPreferences
	''' <summary>
	'''   Constructor for each property in the "General" preferences.
	''' </summary>
	''' <remarks>
	'''   Remark for the Friend Sub New Method GeneralPreferences.
	''' </remarks>
	Friend Sub New()
	End Sub

	''' <summary>
	'''   Determines the percentiles to include in reports. Valid percentile values range from
	'''   0 through 100.
	''' </summary>
	<ComVisible(False)> _
	Public Property Percentiles() As Double()
		Get
			' Hidden from COM because a Double() does not marshal as the scripting array
			' shape. COM callers use GetPercentiles and SetPercentiles instead.
			Return GeneralPreferences.Percentiles
		End Get
		Set(ByVal value As Double())
			' No 0 to 100 range check happens here, so values are stored as given.
			GeneralPreferences.Percentiles = value
		End Set
	End Property

	''' <summary>
	'''   Determines the default window size as specified in "General" preferences. This property
	'''   may be one of the following values: Full, Custom, 4x3, or 16by9.
	''' </summary>
	Public Property WindowDefaultSize() As RiskWindowSize
		Get
			' The internal window size is mapped to the public enum by member name, so both
			' enums must keep matching names.
			Return DirectCast([Enum].Parse(GetType(RiskWindowSize), GeneralPreferences.WindowDefaultSize.ToString()), RiskWindowSize)
		End Get
		Set(ByVal Value As RiskWindowSize)
			' The value is validated before conversion, and the returned value replaces the
			' argument.
			Value = CheckEnumeration.WindowSize(Value, "RiskWindowSize")
			GeneralPreferences.WindowDefaultSize = DirectCast([Enum].Parse(GetType(Galvator.Risk.Main.WindowSize), Value.ToString()), Galvator.Risk.Main.WindowSize)
		End Set
	End Property

	''' <summary>
	'''   Provides access to the general preferences.
	''' </summary>
	Private ReadOnly Property GeneralPreferences() As Preferences
		Get
			Dim l_Application As RiskApplication = Globals.g_Application
			Return l_Application.Preferences
		End Get
	End Property

	''' <summary>
	'''   Used internally by the XDK. Do not call or reference this method in your code.
	''' </summary>
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Function GetPercentiles() As <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> Array
		Dim values() As Double = GeneralPreferences.Percentiles
		' Both Nothing and an empty array return Nothing, so COM callers get an empty variant
		' rather than a zero-length SafeArray.
		If values Is Nothing OrElse values.Count = 0 Then
			Return Nothing
		End If

		' The array is rebased to the scripting base index. For example, with a base of 1,
		' three percentiles come back with bounds 1 to 3.
		Return ArrayUtil.ArrayChangeBaseIndex(values, GetType(Double), Globals.g_BaseIndex)
	End Function

	''' <summary>
	'''   Used internally by the XDK. Do not call or reference this method in your code.
	''' </summary>
	<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
	Public Sub SetPercentiles(<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef p_Percentiles As Array)
		Dim values() As Double
		' The incoming array is rebased to 0 whatever its lower bound. For example, a VBA
		' array declared 1 To 3 becomes 0 To 2 before it is stored.
		values = DirectCast(ArrayUtil.ArrayChangeBaseIndex(p_Percentiles, GetType(Double), 0), Double())
		GeneralPreferences.Percentiles = values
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
End Class
