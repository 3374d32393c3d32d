namespace Galvator.DT.Native
{
	/// <summary>
	/// Static functions that allow you to determine if doubles are special libRSKern error or note codes, and special Excel values
	/// </summary>
	public class SpecialDoubleValues
	{
		#region Functions that work for only RSKLIB_VERSIONS_8 and greater
		/// <summary>
		/// Returns true if value denotes an undefined value. Undefined values are returned by some arithmetic operations performed on other special values.
		/// <para></para>
		/// See also NaN, Excel_Nil.
		/// <para>(Requires RSKLIB_VERSIONS_8)</para>
		/// </summary>
		public static bool IsUndefined(double value) { return RSKLIB_Funcs.RSK8_DoubleIsUndefined(value); }

		/// <summary>
		/// Returns true if value denotes a boolean false value
		/// <para></para>
		/// <para>(Requires RSKLIB_VERSIONS_8)</para>
		/// </summary>
		public static bool IsBooleanFalse(double value) { return RSKLIB_Funcs.RSK8_DoubleIsBooleanFalse(value); }

		/// <summary>
		/// Returns true if value denotes a boolean true value
		/// <para></para>
		/// <para>(Requires RSKLIB_VERSIONS_8)</para>
		/// </summary>
		public static bool IsBooleanTrue(double value) { return RSKLIB_Funcs.RSK8_DoubleIsBooleanTrue(value); }

		/// <summary>
		/// Returns true if value denotes an Excel Nil value (empty cell)
		/// <para></para>
		/// See also IsUndefined
		/// <para>(Requires RSKLIB_VERSIONS_8)</para>
		/// </summary>
		public static bool IsExcelNil(double value) { return RSKLIB_Funcs.RSK8_DoubleIsExcelNil(value); }
		#endregion

		#region Functions that work for all versions
		/// <summary>
		/// Returns true if value denotes the value of an error in the library rather than the actual numeric value.
		/// <para>
		/// Excel-style errors always return true. Note, error flags should not be passed to functions like
		/// exp(double): exp() will assert if it is passed an error flag (this is to detect logic errors)
		/// </para>
		/// <para></para>
		/// See also IsExcelErr
		/// </summary>
		public static bool IsError(double value) { return RSKLIB_Funcs.RSK4_DoubleIsError(value) != 0; }

		/// <summary>
		/// Returns true if value denotes a value that was filtered (using the Raw Data Filter) and therefore not included in statistics
		/// <para></para>
		/// See also IsExcelErrNA
		/// </summary>
		public static bool IsFiltered(double value)                  { return RSKLIB_Funcs.RSK4_DoubleIsFiltered(value) != 0; }
		/// <summary>
		/// The RSK8 checks above return bool directly. The RSK4 and RSK5 calls return an integer
		/// that is nonzero on a match, and the comparison turns it into a bool. Per the enclosing
		/// region, these work with every library version.
		/// </summary>
		public static bool IsDiv0(double value)                      { return RSKLIB_Funcs.RSK4_DoubleIsDiv0(value) != 0; }
		public static bool IsOverflow(double value)                  { return RSKLIB_Funcs.RSK4_DoubleIsOverflow(value) != 0; }
		public static bool IsUnderflow(double value)                 { return RSKLIB_Funcs.RSK4_DoubleIsUnderflow(value) != 0; }
		public static bool IsMissingArg(double value)                { return RSKLIB_Funcs.RSK4_DoubleIsMissingArg(value) != 0; }
		public static bool IsInvalidP(double value)                  { return RSKLIB_Funcs.RSK4_DoubleIsInvalidP(value) != 0; }
		/// <summary>
		/// Returns true if value denotes a NaN (Not a Number) value, which results from invalid operations on valid data.
		/// <para></para>
		/// See also IsUndefined
		/// </summary>
		public static bool IsNaN(double value)                       { return RSKLIB_Funcs.RSK4_DoubleIsNaN(value) != 0; }

		/// <summary>
		/// Returns true if value denotes an error that would be returned by an Excel method, because it's an Excel-NA
		/// or an Excel-Error.
		/// </summary>
		public static bool IsExcelErr(double value)                  { return RSKLIB_Funcs.RSK5_DoubleIsExcelErr(value) != 0; }
		/// <summary>
		/// Each of these tests for one particular Excel error code, while IsExcelErr above matches
		/// the whole family. Per the IsError summary, a value that matches here also makes IsError
		/// return true.
		/// </summary>
		public static bool IsExcelErrNull(double value)              { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrNull(value) != 0; }
		public static bool IsExcelErrDiv0(double value)              { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrDiv0(value) != 0; }
		public static bool IsExcelErrValue(double value)             { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrValue(value) != 0; }
		public static bool IsExcelErrRef(double value)               { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrRef(value) != 0; }
		public static bool IsExcelErrName(double value)              { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrName(value) != 0; }
		public static bool IsExcelErrNum(double value)               { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrNum(value) != 0; }
		public static bool IsExcelErrNA(double value)                { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrNA(value) != 0; }
		public static bool IsExcelErrGetting_Data(double value)      { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrGetting_Data(value) != 0; }
		public static bool IsExcelErrSpill(double value)             { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrSpill(value) != 0; }
		public static bool IsExcelErrUnknown(double value)           { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrUnknown(value) != 0; }
		public static bool IsExcelErrField(double value)             { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrField(value) != 0; }
		public static bool IsExcelErrCalc(double value)              { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrCalc(value) != 0; }
		public static bool IsExcelErrConnect(double value)           { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrConnect(value) != 0; }
		public static bool IsExcelErrBlocked(double value)           { return RSKLIB_Funcs.RSK5_DoubleIsExcelErrBlocked(value) != 0; }
		#endregion
	}
}
