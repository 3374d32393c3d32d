Imports System.Reflection
Imports System.Runtime.InteropServices

''' <summary>
''' Wraps a native genetic-optimization library that ships as two DLLs, one 32-bit and one 64-bit.
''' Each native export is declared twice, once per DLL name, and a public shared wrapper picks the
''' right one with Environment.Is64BitProcess, writes an "About to call" line and a "returned" line
''' to the context's debug log, and returns the raw native status. InitializeLibrary must run before
''' any other call, because it preloads the matching DLL by full path and then initializes the
''' native side. The structures and constants mirror native layouts and numbers, and the error
''' helpers turn negative status codes into text, log entries and exceptions.
''' </summary>
Public Class EvLib

#Region "Enumerations/Structures Defined in this File"

    ''' <remarks>Ocde in this file must be EXACTLY aligned with code in evlib_sdk.h, EvLib.vb, and EvolverDLL.vb!</remarks>
    <StructLayout(LayoutKind.Sequential, Pack:=4), ComVisible(True)>
    Public Structure ChromosomeInfoVB
        ''' <summary>
        ''' One record per chromosome in the array EvLogCreateWVB sends. ComVisible lets the
        ''' marshaller describe this type as a COM record for that VT_RECORD SafeArray. This field
        ''' crosses as a BSTR, a length-prefixed UTF-16 string, not an ANSI char pointer. The
        ''' CharSet.Ansi on the imports does not change that, because an explicit MarshalAs always
        ''' takes precedence.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Public Name As String
        ''' <summary>
        ''' Crosses as a SafeArray whose elements are BSTRs. The native side therefore receives the
        ''' bounds together with the names and can take the gene-name count from the array itself,
        ''' without a separate count field.
        ''' </summary>
        <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_BSTR)> Public GeneNames() As String
    End Structure

    ''' <remarks>Ocde in this file must be EXACTLY aligned with code in evlib_sdk.h, EvLib.vb, and EvolverDLL.vb!</remarks>
    <StructLayout(LayoutKind.Sequential, Pack:=4), ComVisible(True)>
    Public Structure ConstraintInfoVB
        ''' <summary>
        ''' One record per constraint in the array EvLogCreateWVB sends. With sequential layout and
        ''' Pack 4 the fields lie in declared order, so reordering them here changes how the native
        ''' side reads each record.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Public Name As String
        ''' <summary>
        ''' Four bytes wide in this record, while the EvConstraintAddWVB import takes hardOrSoft as
        ''' a 2-byte Short. Any value copied between the two paths has to respect both widths.
        ''' </summary>
        Public HardOrSoft As Integer
        ''' <summary>
        ''' VariantBool marshals as a 2-byte VARIANT_BOOL, with -1 for True and 0 for False. A plain
        ''' Boolean field would instead become a 4-byte Win32 BOOL.
        ''' </summary>
        <MarshalAs(UnmanagedType.VariantBool)> Public ReportedAsNumber As Boolean
    End Structure

    ''' <summary>
    ''' EvPopGetRunStatus and EvPopSetRunStatus move these values to and from the native side as
    ''' Short through CType, so each number must match the native list. Member names may change but
    ''' the numbers may not. An unknown native number still converts, and its ToString in the debug
    ''' log is just the digits.
    ''' </summary>
    Public Enum EvRunStatus
        None = 0
        Initializing = 1
        Optimizing = 2
        MarkToStop = 3
        MarkToPause = 4
        Paused = 5
        Stopped = 6
        MarkToMoveToNextOptimization = 7    'the user choose to move to the next optimization, and we are waiting for it to stop
        EvRunStatusComplete = 8
        EvRunStatusFailed = 9
        EvRunStatus_Aborted = 10
        EvRunStatusAccelerated = 11
    End Enum

    ''' <remarks>Ocde in this file must be EXACTLY aligned with code in evlib_sdk.h, EvLib.vb, and EvolverDLL.vb!</remarks>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure ExtraLogDataType
        ''' <summary>
        ''' With LayoutKind.Sequential and Pack 4, no field is aligned past 4 bytes. Mean therefore
        ''' starts at offset 4, straight after this Int32, rather than at 8. The native struct must
        ''' use the same packing, or every Double after this one is read from the wrong offset.
        ''' </summary>
        Public Iters As Int32
        Public Mean As Double
        Public Stdev As Double
        Public Min As Double
        Public Max As Double
        ''' <summary>
        ''' Sits at offset 36, after Iters at 0 and the four Doubles at 4, 12, 20 and 28. The Double
        ''' that follows begins at 40 with no padding in between.
        ''' </summary>
        Public ValidTrialCount As Int32
        Public EFConstrainedValue As Double
        Public EFConstraintMetForSomeConstrainingValue As Int32
        Public EFTrialCount As Double
        ''' <summary>
        ''' The last field sits at offset 60, which makes the struct 64 bytes in total
        ''' (4+8+8+8+8+4+8+4+8+4), the same figure as EXTRA_LOG_DATA_SIZE. Adding, removing or
        ''' widening a field here changes only the managed size unless the native struct changes
        ''' identically.
        ''' </summary>
        Public EFOptimizationNumber As Int32
    End Structure

    ''' <remarks>Ocde in this file must be EXACTLY aligned with code in evlib_sdk.h, EvLib.vb, and EvolverDLL.vb!</remarks>
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Public Structure SharedConstraintsType
        ''' <summary>
        ''' A generic pair that each EvChrSetConstraints_* wrapper fills from its own structure.
        ''' Grouping sends NumGroups and AllGroupsMustBePresentInChromosome, project sends numRows
        ''' and numCols, and schedule sends numRows and NumTimeBlocks. The struct is eight bytes,
        ''' and its meaning depends wholly on which wrapper filled it.
        ''' </summary>
        Public Val1 As Int32
        Public Val2 As Int32
    End Structure

    ''' <remarks>Ocde in this file must be EXACTLY aligned with code in evlib_sdk.h, EvLib.vb, and EvolverDLL.vb!</remarks>
    Public Structure ProjectConstraintsType
        ''' <summary>
        ''' This structure never crosses to native code itself. EvChrSetConstraints_Project copies
        ''' numRows into Val1 and numCols into Val2 of a SharedConstraintsType, and only that copy
        ''' is marshalled.
        ''' </summary>
        Public numRows As Integer
        Public numCols As Integer
    End Structure

    ''' <remarks>Ocde in this file must be EXACTLY aligned with code in evlib_sdk.h, EvLib.vb, and EvolverDLL.vb!</remarks>
    Public Structure ScheduleConstraintsType
        ''' <summary>
        ''' EvChrSetConstraints_Schedule copies these into Val1 and Val2. For example, 10 rows over
        ''' 5 time blocks reach the native side as Val1=10 and Val2=5.
        ''' </summary>
        Public numRows As Integer
        Public NumTimeBlocks As Integer
    End Structure

    ''' <remarks>Ocde in this file must be EXACTLY aligned with code in evlib_sdk.h, EvLib.vb, and EvolverDLL.vb!</remarks>
    Public Structure GroupingConstraintsType
        Public NumGroups As Integer
        ''' <summary>
        ''' Declared Integer rather than Boolean, so EvChrSetConstraints_Grouping can copy it
        ''' straight into SharedConstraintsType.Val2 without conversion. Whatever number the caller
        ''' stores is what the native side sees.
        ''' </summary>
        Public AllGroupsMustBePresentInChromosome As Integer
    End Structure
#End Region

    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================
    '           Do not remove the following! They are used by the Release Manager to determine 32 versus 64 bit!
    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================

    ''' <summary>
    ''' Name of win32 and x86 dll (and lib) that contains the Evolver and Risk Optimization code.
    ''' </summary>
    Private Const DLL_NAME_x86 As String = "EvLib8_x86.dll"
    ''' <summary>
    ''' Both DLL names are Const because DllImport attribute arguments must be compile-time
    ''' constants. InitializeLibrary builds the same file names from separate literals and preloads
    ''' that file, so a rename must be made in both places. Otherwise the bare-name imports would no
    ''' longer match the module already in memory.
    ''' </summary>
    Private Const DLL_NAME_x64 As String = "EvLib8_x64.dll"

    ''' <summary>
    ''' Success for all methods that return a short error code.
    ''' This value will ALWAYS BE equal to zero - and will never change!
    ''' </summary>
    Public Const NOERROR As Short = 0

    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================
    '               Do not remove the above! They are used by the Release Manager to determine 32 versus 64 bit!
    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================

    Private Const EV_DEBUG_MEMCHECK As Short = 1                    'If z/os, causes EvInit to update global variable DynamicStorageAreaMaxUsed
    Private Const EV_DEBUG_ASSERT As Short = 2                      'Run-time error when an error occurs - cannot be specified for release version
    Private Const EV_DEBUG_SHOW_ERROR_MESSAGES As Short = 4         'Usually used for debugging, when EvGetErrorText has no greater value than
    ''' <summary>
    ''' The debug values are distinct bits (1, 2, 4, 8), so they could be ORed together.
    ''' InitializeLibrary passes this bit alone when the context's debug log is enabled, and zero
    ''' otherwise.
    ''' </summary>
    Private Const EV_DEBUG_LOG As Short = 8                         'Writes summary of each trial attempted to specified file

    ''' <summary>
    ''' Returned by EvOrgGetResult if a result has not yet been entered for this organism.
    ''' </summary>
    Public Const EV_INVALID_RESULT As Double = -1.001E+300

    ''' <summary>
    ''' Value used to determine whether a table entry has ever been assigned a value
    ''' </summary>
    Public Const EV_TABLE_ENTRY_EMPTY As Double = -1.0E+300

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means A is ALWAYS scheduled
    ''' at the same time as B
    ''' </summary>
    Public Const EV_SCHEDULE_A_AT_SAME_TIME_AS_B As Double = 1.0

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means A and B are either
    ''' scheduled at different times or both are not scheduled.
    ''' </summary>
    Public Const EV_SCHEDULE_A_NOT_AT_SAME_TIME_AS_B As Double = 2.0

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means A is ALWAYS scheduled
    ''' before B.
    ''' </summary>
    Public Const EV_SCHEDULE_A_BEFORE_B As Double = 3.0

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means A must always occur
    ''' at a specific time B.
    ''' </summary>
    Public Const EV_SCHEDULE_A_AT_TIME_B As Double = 4.0

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means A is scheduled at the
    ''' same time as B or before B.
    ''' </summary>
    Public Const EV_SCHEDULE_A_AT_SAME_TIME_OR_BEFORE_B As Double = 5.0

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means A is scheduled at the
    ''' same time as B or after B.
    ''' </summary>
    Public Const EV_SCHEDULE_A_AT_SAME_TIME_OR_AFTER_B As Double = 6.0

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means if A is ever scheduled
    ''' at time B, it is at time B incorrectly; it may still be scheduled properly at other times.
    ''' </summary>
    Public Const EV_SCHEDULE_A_NOT_AT_TIME_B As Double = 7.0

    ''' <summary>
    ''' In a schedule chromosome, a value in a table entry that means A is ALWAYS scheduled
    ''' after B.
    ''' </summary>
    Public Const EV_SCHEDULE_A_AFTER_B As Double = 8.0

    ''' <summary>
    ''' Indicates last return value is okay
    ''' </summary>
    Public Const EV_RESULT_OK As Short = 0

    ''' <summary>
    ''' These short result codes continue the numbering begun by EV_RESULT_OK. They are compared
    ''' with numbers the native library produces, so their values have to stay as the native side
    ''' defines them.
    ''' </summary>
    Public Const EV_RESULT_NEVER_CALCULATED As Short = 1

    Public Const EV_RESULT_CONSTRAINTS_NOT_MET As Short = 2

    '===================================================================================================================================================
    '===================================================================================================================================================
    '===================================================================================================================================================
    '           EvLib.VB
    '===================================================================================================================================================
    '===================================================================================================================================================
    '===================================================================================================================================================

    ''' <summary>
    ''' Set by trial requester in EvOrgGetTrial in the ResultFlags parameter for any trial which
    ''' returns a result that is the best result seen so far for the organism represented by the
    ''' trial passed in.
    ''' </summary>
    ''' <remarks>
    ''' This flag is not set by the trial requester when a thrial is returned that is better
    ''' than the best result seen so far for the organism, but for which a final constraint failed
    ''' and therefore the ObjectiveValueWithPenalties is worse than it would otherwise be for 
    ''' other trials for the organism.
    ''' </remarks>
    Public Const EV_FLAGS_BEST_RESULT_SO_FAR As Short = 1

    ''' <summary>
    ''' Set by trial requester in EvOrgGetTrial in the ResultFlags parameter for any trial which is the
    ''' best result seen so far for the organism represented by the trial passed in, and for which a 
    ''' final constraint was NOT MET.
    ''' </summary>
    Public Const EV_FLAGS_CONSTRAINTS_NOT_MET As Short = 2

    ''' <summary>
    ''' Set by trial requester in EvOrgGetTrial in the ResultFlags parameter for EVERY trial, if this flag is set
    ''' in the Result_Flags parameter for EvPopCreate.
    ''' </summary>
    ''' <remarks>This is used when the calling program needs to find not only the best result seen
    ''' for this organism, but also the closest result seen so far for this organism (if the best
    ''' result for this organism was not achieved.</remarks>
    Public Const EV_FLAGS_FIND_THE_CLOSEST_VALUE_FOUND As Short = 4

    ''' <summary>
    ''' Returned by EvPopCreate if no populations can be created.
    ''' </summary>
    Private Const EV_INVALID_POP_HANDLE As Integer = -1

    ''' <summary>
    ''' The error codes are negative and step down by one from EV_INVALID_POP_HANDLE, which keeps
    ''' them apart from NOERROR (0). Every one of them, -1 through -52, fits in a Short, so
    ''' EvLibErrorDescription's narrowing of an Int32 code to Short leaves them unchanged; for
    ''' example, -14 stays -14.
    ''' </summary>
    Private Const EV_INVALID_VARIABLE_NUMBER As Integer = -2

    Private Const EV_INVALID_OPERATOR_NUMBER As Integer = -3

    Private Const EV_OPERATOR_SOLVING_METHOD_DISAGREEMENT As Integer = -4

    ''' <summary>
    ''' Returned by EvOper_GetIndexFromName if it cannot find the Solving_Method_Name for which the users requests an index
    ''' </summary>
    Private Const EV_INVALID_SOLVING_METHOD_NAME As Integer = -5

    ''' <summary>
    ''' Returned by EvOper_GetIndexFromName if it cannot find the named operator.
    ''' </summary>
    Private Const EV_INVALID_OPERATOR_NAME As Integer = -6

    Private Const EV_INVALID_SOLVING_METHOD_NUMBER As Integer = -7

    ''' <summary>
    ''' Returned by EvError_GetText if the message number is invalid. This should NEVER happen
    ''' and should be considered a bug.
    ''' </summary>
    Private Const EV_INVALID_MESSAGE As Integer = -8

    Private Const EV_POP_LIMIT_REACHED As Integer = -9

    Private Const EV_INVALID_BASE_INDEX As Integer = -10

    Private Const EV_INVALID_GENE_RANGE_CONSTRAINT As Integer = -11

    Private Const EV_INVALID_PROGRESS_STEP_NUMBER As Integer = -12

    Private Const EV_OUT_OF_MEMORY As Integer = -13

    ''' <summary>
    ''' The one code ThrowEvLibException singles out. For -14 it throws a PalDisplayableException
    ''' with a localized message instead of the generic PalException, after the error has already
    ''' been written to the debug log.
    ''' </summary>
    Private Const EV_INVALID_CONSTRAINTS As Integer = -14

    Private Const EV_INVALID_FUNCTION_FOR_SOLVING_METHOD As Integer = -15

    Private Const EV_INVALID_POP_NUMBER As Integer = -16

    Private Const EV_CONSTRAINTS_NOT_MET As Integer = -17

    Private Const EV_INVALID_ORGANISM_NUMBER As Integer = -18

    Private Const EV_CANT_LOAD_EVOLVER_DLL As Integer = -19

    Private Const EV_CANT_FIND_EVOLVER_FUNCTION_IN_DLL As Integer = -20

    Private Const EV_INVALID_CHROMOSOME_NUMBER As Integer = -21

    ''' <summary>
    ''' Returned by EvPopCreate if Min_Max_Closest is not a valid value
    ''' </summary>
    Private Const EV_INVALID_MIN_MAX_CLOSEST As Integer = -22

    Private Const EV_TOO_FEW_CHROMOSOMES_PER_ORGANISM As Integer = -23

    Private Const EV_TOO_FEW_ORGANISMS_PER_POP As Integer = -24

    Private Const EV_TOO_MANY_ORGANISMS_PER_POP As Integer = -25

    Private Const EV_TOO_MANY_CHROMOSOMES_PER_ORGANISM As Integer = -26

    Private Const EV_TOO_MANY_GENES_PER_CHROMOSOME As Integer = -27

    Private Const EV_TOO_MANY_GENES_PER_ORGANISM As Integer = -28

    Private Const EV_TOO_FEW_GENES_PER_ORGANISM As Integer = -29

    ''' <summary>
    ''' Returned by EvGeneGetRange if a call to EvGeneSetRange has never been made for this gene (ie. if
    ''' this gene has never been initialized).
    ''' </summary>
    Private Const EV_CHROMOSOME_NOT_INITIALIZED As Integer = -30

    ''' <summary>
    ''' Returned by EvOrgGetTrial if Result_Flags_Don't_Care is set but Result_Flags is invalid
    ''' </summary>
    Private Const EV_INVALID_RESULT_FLAG_VALUE As Integer = -31

    ''' <summary>
    ''' Schedule chromosome: Invalid Gene value, or given the constraints there exists no valid gene
    ''' for this gene in the chromosome
    ''' </summary>
    Public Const EV_SCHEDULE_GENE_INVALID As Integer = -32

    ''' <summary>
    ''' In this run of error codes, EV_SCHEDULE_GENE_INVALID (-32) is the only Public member, so
    ''' code outside the class can compare against it. The others, this one included, are visible
    ''' only inside EvLib.
    ''' </summary>
    Private Const EV_TOO_FEW_GENES_PER_CHROMOSOME As Integer = -33

    Private Const EV_INVALID_GENE_NUMBER As Integer = -34

    Private Const EV_INVALID_SLOT_NUMBER As Integer = -35

    ''' <summary>
    ''' Used internally by EvOrgCreateEvalOrg and EvTest_CreateEvalOrg to ignore this organism
    ''' when evaluating population recalculations and de-recalculations.
    ''' </summary>
    Private Const EV_ORGANISM_DOES_NOT_YET_EXIST As Integer = -36

    ''' <summary>
    ''' Returned by EvGeneGetValue if EvGeneSetValue has never been called for this gene.
    ''' </summary>
    Private Const EV_VARIABLE_NEVER_ASSIGNED As Integer = -37

    Private Const EV_EDITION_CAPABILITY_EXCEEDED As Integer = -38

    Private Const EV_INVALID_CONSTRAINT_NUM As Integer = -39

    Private Const EV_INVALID_MUTATION_RATE As Integer = -40

    Private Const EV_INVALID_CROSSOVER_RATE As Integer = -41

    Private Const EV_INVALID_BACKTRACK_RATE As Integer = -42

    Private Const EV_INVALID_MUTATION_MODE As Integer = -43

    Private Const EV_NO_APPLICABLE_OPERATOR As Integer = -44

    Private Const EV_NOT_IN_SOLVING_METHOD As Integer = -45

    Private Const EV_EVOLVER_NOT_INSTALLED_PROPERLY As Integer = -46

    Private Const EV_CANNOT_MAKE_LOG_FILE As Integer = -47

    ''' <summary>
    ''' Returned by EvLog_WriteRecord if it cannot open/create the log file.
    ''' </summary>
    Private Const EV_CANNOT_OPEN_LOG_FILE As Integer = -48

    Private Const EV_CANNOT_READ_LOG_FILE As Integer = -49

    Private Const EV_INVALID_LOG_FILE_RECORD_NUMBER As Integer = -50

    Private Const EV_EDK_AUTHORIZATION_INVALID As Integer = -51

    Private Const EV_EDK_NETWORK_QUOTA_REACHED As Integer = -52

    ''' <summary>
    ''' Ideally, the size of this value and the following should be automatically linked together,
    ''' but I can't figure out how to link the language C-script value above together with the
    ''' dimension of the above array in the language C structure
    ''' </summary>
    Public Const EXTRA_LOG_DATA_SIZE As Integer = 64

    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================
    '           Do not remove the following! They are used by the Release Manager to determine 32 versus 64 bit!
    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================

    <DllImport("kernel32.dll", CharSet:=CharSet.Ansi, EntryPoint:="LoadLibraryA", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function LoadLibrary(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As IntPtr
    End Function

    ''' <summary>
    ''' EvInitVB in the 32-bit DLL. Every x86/x64 pair in this block differs only in the DLL name.
    ''' The runtime resolves a DllImport's DLL on first call, so a process loads only the DLL whose
    ''' declarations it actually calls. Calling the twin of the wrong bitness fails to load that
    ''' DLL.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvInitVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvInit86(baseIndex As Short, idebugFlags As Short, productCode As Integer, productEdition As Integer, productLanguage As Integer) As Short
    End Function

    ''' <summary>
    ''' Same signature as EvInit86, and InitializeLibrary calls it in a 64-bit process. The product,
    ''' edition and language enums arrive here as Integer and the base index as Short, so those
    ''' widths must match the native parameters.
    ''' </summary>
    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvInitVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvInit64(baseIndex As Short, idebugFlags As Short, productCode As Integer, productEdition As Integer, productLanguage As Integer) As Short
    End Function

    ''' <summary>
    ''' EvFree takes no arguments and returns a Short. FreeLibrary is the only caller of this pair.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvFree", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvFree86() As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvFree", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvFree64() As Short
    End Function

    ''' <summary>
    ''' The single native export EvReadTempData is declared twice per DLL, once with a ByRef Integer
    ''' and once with a ByRef Double. ByRef passes the address of the caller's variable, and
    ''' numBytes tells the native side how many bytes live at that address. The helpers below pass 4
    ''' for an Integer and 8 for a Double.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvReadTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvReadTempDataInteger86(cnum As Short, ByRef theData As Integer, numBytes As Short) As Short
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvReadTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvReadTempDataDouble86(cnum As Short, ByRef theData As Double, numBytes As Short) As Short
    End Function

    ''' <summary>
    ''' The write counterpart of the read declarations. The value still travels by reference, so
    ''' native code reads numBytes bytes starting at the address of the Integer or Double supplied.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvWriteTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvWriteTempDataInteger86(cnum As Short, ByRef theData As Integer, numBytes As Short) As Short
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvWriteTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvWriteTempDataDouble86(cnum As Short, ByRef theData As Double, numBytes As Short) As Short
    End Function

    ''' <summary>
    ''' The 64-bit twins of the four temp-data declarations above. They share the EvReadTempData and
    ''' EvWriteTempData entry points and differ only in the DLL they bind to.
    ''' </summary>
    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvReadTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvReadTempDataInteger64(cnum As Short, ByRef theData As Integer, numBytes As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvReadTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvReadTempDataDouble64(cnum As Short, ByRef theData As Double, numBytes As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvWriteTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvWriteTempDataInteger64(cnum As Short, ByRef theData As Integer, numBytes As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvWriteTempData", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvWriteTempDataDouble64(cnum As Short, ByRef theData As Double, numBytes As Short) As Short
    End Function

    ''' <summary>
    ''' errMsg is a ByRef BSTR. The native side sets the string, and the marshaller turns it back
    ''' into a managed String that replaces whatever the caller passed in. EvLibErrorDescription
    ''' passes an empty string here.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvGetErrorTextWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvGetErrorText86(errNum As Short, <MarshalAs(UnmanagedType.BStr)> ByRef errMsg As String)
    End Sub

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvGetErrorTextWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvGetErrorText64(errNum As Short, <MarshalAs(UnmanagedType.BStr)> ByRef errMsg As String)
    End Sub

    ''' <summary>
    ''' Fills three ByRef BSTR outputs for one exceptionId and returns an Integer status.
    ''' EvLibErrorDescription uses this pair only when told the code is one of the long codes.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvGetExceptionInfoWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGetExceptionInfo86(exceptionId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionName As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodName As String, <MarshalAs(UnmanagedType.BStr)> ByRef message As String) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvGetExceptionInfoWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGetExceptionInfo64(exceptionId As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef exceptionName As String, <MarshalAs(UnmanagedType.BStr)> ByRef methodName As String, <MarshalAs(UnmanagedType.BStr)> ByRef message As String) As Integer
    End Function

    ''' <summary>
    ''' operIndex is a Short, the same type EvOperGetIndexFromName returns, so a looked-up operator
    ''' index can be passed straight in without conversion.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrOperAdd", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrOperAdd86(popHandle As Integer, chromosomeNum As Integer, operIndex As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrOperAdd", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrOperAdd64(popHandle As Integer, chromosomeNum As Integer, operIndex As Short) As Short
    End Function

    ''' <summary>
    ''' theTable is declared as a single ByRef Double. The EvChrSetConstraints wrapper passes the
    ''' table's first element, and a Double array is contiguous and blittable. The native side
    ''' therefore receives the address where the whole table begins.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrSetConstraints", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrSetConstraints86(thePopHandle As Integer, chromosomeNum As Integer, ByRef theParameters As SharedConstraintsType, ByRef theTable As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrSetConstraints", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrSetConstraints64(thePopHandle As Integer, chromosomeNum As Integer, ByRef theParameters As SharedConstraintsType, ByRef theTable As Double) As Short
    End Function

    ''' <summary>
    ''' The rate goes in by value as a Double and a Short status comes back. The getter pair below
    ''' returns the rate itself instead of a status.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrSetCrossoverRate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrSetCrossoverRate86(thePopHandle As Integer, AdjustableGroupNum As Integer, theRate As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrSetCrossoverRate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrSetCrossoverRate64(thePopHandle As Integer, AdjustableGroupNum As Integer, theRate As Double) As Short
    End Function

    ''' <summary>
    ''' Returns the Double directly, so this call produces no status code. The wrapper logs that
    ''' value in place of a status.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetCrossoverRate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetCrossoverRate86(thePopHandle As Integer, AdjustableGroupNum As Integer) As Double
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetCrossoverRate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetCrossoverRate64(thePopHandle As Integer, AdjustableGroupNum As Integer) As Double
    End Function

    ''' <summary>
    ''' Mode and rate are set together in a single call. EvChrGetMutationMode reads both back
    ''' through ByRef arguments, while EvChrGetCurrentMutationRate returns a rate as its result.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrSetMutationMode", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrSetMutationMode86(thePopHandle As Integer, AdjustableGroupNum As Integer, theMode As Short, theRate As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrSetMutationMode", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrSetMutationMode64(thePopHandle As Integer, AdjustableGroupNum As Integer, theMode As Short, theRate As Double) As Short
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetMutationMode", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetMutationMode86(thePopHandle As Integer, AdjustableGroupNum As Integer, ByRef theMode As Short, ByRef theRate As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetMutationMode", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetMutationMode64(thePopHandle As Integer, AdjustableGroupNum As Integer, ByRef theMode As Short, ByRef theRate As Double) As Short
    End Function

    ''' <summary>
    ''' Returns a Double directly with no status. Parameters bind to the native export by position,
    ''' not by name.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetCurrentMutationRate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetCurrentMutationRate86(thePopHandle As Integer, AdjustableGropuNum As Integer) As Double
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetCurrentMutationRate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetCurrentMutationRate64(thePopHandle As Integer, AdjustableGropuNum As Integer) As Double
    End Function

    ''' <summary>
    ''' min, max and mustBeInteger all come back by reference. mustBeInteger is a 2-byte Short here,
    ''' not a Boolean, and the wrapper leaves it that way.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneGetRange", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneGetRange86(thePopHandle As Integer, AdjustableGroupNum As Integer, geneNum As Integer, ByRef minValue As Double, ByRef maxValue As Double, ByRef mustBeInteger As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneGetRange", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneGetRange64(thePopHandle As Integer, AdjustableGroupNum As Integer, geneNum As Integer, ByRef minValue As Double, ByRef maxValue As Double, ByRef mustBeInteger As Short) As Short
    End Function

    ''' <summary>
    ''' The setter matching EvGeneGetRange, taking the same three values by value in the same order.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneSetRange", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneSetRange86(thePopHandle As Integer, AdjustableGroupNum As Integer, geneNum As Integer, minValue As Double, maxValue As Double, mustBeInteger As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneSetRange", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneSetRange64(thePopHandle As Integer, AdjustableGroupNum As Integer, geneNum As Integer, minValue As Double, maxValue As Double, mustBeInteger As Short) As Short
    End Function

    ''' <summary>
    ''' Identifies one gene by population handle, adjustable group, organism number and gene number.
    ''' EvGeneGetValue uses the same four coordinates and returns the value through a ByRef output.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneSetValue", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneSetValue86(thePopHandle As Integer, AdjustableGroupNum As Integer, orgNum As Integer, geneNum As Integer, geneValue As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneSetValue", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneSetValue64(thePopHandle As Integer, AdjustableGroupNum As Integer, orgNum As Integer, geneNum As Integer, geneValue As Double) As Short
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneGetValue", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneGetValue86(thePopHandle As Integer, AdjustableGroupNum As Integer, orgNum As Integer, geneNum As Integer, ByRef geneValue As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvGeneGetValue", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvGeneGetValue64(thePopHandle As Integer, AdjustableGroupNum As Integer, orgNum As Integer, geneNum As Integer, ByRef geneValue As Double) As Short
    End Function

    ''' <summary>
    ''' Returns the gene count as a plain Integer instead of a status code.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetGeneCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetGeneCount86(thePopHandle As Integer, chromosomeNum As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvChrGetGeneCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvChrGetGeneCount64(thePopHandle As Integer, chromosomeNum As Integer) As Integer
    End Function

    ''' <summary>
    ''' constraintName crosses as a BSTR by reference and hardOrSoft as a Short. The result is an
    ''' Integer, not the Short status most of these imports return.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvConstraintAddWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvConstraintAddWVB86(popHandle As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef constraintName As String, hardOrSoft As Short) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvConstraintAddWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvConstraintAddWVB64(popHandle As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef constraintName As String, hardOrSoft As Short) As Integer
    End Function

    ''' <summary>
    ''' Takes a population handle and a constraint number and returns a Double count, with no status
    ''' code.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvConstraintGetRecalcsMetCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvConstraintGetRecalcsMetCount86(popHandle As Integer, constraintNum As Integer) As Double
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvConstraintGetRecalcsMetCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvConstraintGetRecalcsMetCount64(popHandle As Integer, constraintNum As Integer) As Double
    End Function

    ''' <summary>
    ''' Declared Public, unlike most imports. Both arrays cross as SafeArrays of VT_RECORD with the
    ''' structure type named as the record type, which is why ChromosomeInfoVB and ConstraintInfoVB
    ''' are ComVisible. Because the arrays are ByRef, the native side could also hand arrays back.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogCreateWVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogCreateWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(ChromosomeInfoVB))> ByRef ChromosomeInfoVB() As ChromosomeInfoVB, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(ConstraintInfoVB))> ByRef ConstraintInfoVB() As ConstraintInfoVB, extraDataSizeVB As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogCreateWVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogCreateWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(ChromosomeInfoVB))> ByRef ChromosomeInfoVB() As ChromosomeInfoVB, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType:=GetType(ConstraintInfoVB))> ByRef ConstraintInfoVB() As ConstraintInfoVB, extraDataSizeVB As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogDeleteWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogDeleteWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogDeleteWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogDeleteWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String) As Integer
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetAdjustableVariableNameWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetAdjustableVariableNameWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, geneNum As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef geneName As String) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetAdjustableVariableNameWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetAdjustableVariableNameWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, geneNum As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef geneName As String) As Integer
    End Function

    ''' <summary>
    ''' ReportedAsNumber comes back here as a 2-byte Short. The wrapper turns it into the caller's
    ''' Boolean with CBool.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetConstraintInfoWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetConstraintInfoWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, constraintNum As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef constraintName As String, ByRef hardOrSoft As Integer, ByRef ReportedAsNumber As Short) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetConstraintInfoWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetConstraintInfoWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, constraintNum As Integer, <MarshalAs(UnmanagedType.BStr)> ByRef constraintName As String, ByRef hardOrSoft As Integer, ByRef ReportedAsNumber As Short) As Integer
    End Function

    ''' <summary>
    ''' Returns four counts by reference for the named log file, plus an Integer status.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetCountsWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetCountsWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, ByRef numChromosomes As Integer, ByRef numGenesPerOrganism As Integer, ByRef numConstraints As Integer, ByRef extraDataSize As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetCountsWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetCountsWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, ByRef numChromosomes As Integer, ByRef numGenesPerOrganism As Integer, ByRef numConstraints As Integer, ByRef extraDataSize As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetRecordCountsWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetRecordCountsWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, ByRef trialCount As Integer, ByRef progressStepCount As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetRecordCountsWVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetRecordCountsWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, ByRef trialCount As Integer, ByRef progressStepCount As Integer) As Integer
    End Function

    ''' <summary>
    ''' The by-value constrainingValueIndex sits between two ByRef outputs. Only position binds the
    ''' arguments, so the order here must match the native export exactly.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetRecordCounts2WVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetRecordCounts2WVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, ByRef trialCount As Integer, constrainingValueIndex As Integer, ByRef progressStepCount As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogGetRecordCounts2WVB", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvLogGetRecordCounts2WVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, ByRef trialCount As Integer, constrainingValueIndex As Integer, ByRef progressStepCount As Integer) As Integer
    End Function

    ''' <summary>
    ''' The four arrays cross as SafeArrays of VT_R8, each by reference. extraData is the packed
    ''' ExtraLogDataType, passed by address.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogWriteRecordWVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogWriteRecordWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, isNewBest As Integer, time As Integer, valueWithoutPenalties As Double, valueWithPenalties As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray1() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray2() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray3() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef geneArray() As Double, ByRef extraData As ExtraLogDataType) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogWriteRecordWVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogWriteRecordWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, isNewBest As Integer, time As Integer, valueWithoutPenalties As Double, valueWithPenalties As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray1() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray2() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray3() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef geneArray() As Double, ByRef extraData As ExtraLogDataType) As Integer
    End Function

    ''' <summary>
    ''' Differs from EvLogWriteRecordWVB only in its second argument, which is an Integer SafeArray
    ''' (VT_I4) of indices instead of the isNewBest Integer.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogWriteRecord2WVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogWriteRecord2WVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_I4)> ByRef newBestConstrainingValueIndices() As Integer, time As Integer, valueWithoutPenalties As Double, valueWithPenalties As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray1() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray2() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray3() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef geneArray() As Double, ByRef extraData As ExtraLogDataType) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogWriteRecord2WVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogWriteRecord2WVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_I4)> ByRef newBestConstrainingValueIndices() As Integer, time As Integer, valueWithoutPenalties As Double, valueWithPenalties As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray1() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray2() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray3() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef geneArray() As Double, ByRef extraData As ExtraLogDataType) As Integer
    End Function

    ''' <summary>
    ''' recordNum and trialOrProgressStepNum go in by value. time, both values, trialNum, every
    ''' array and extraData come back by reference, so the native side can fill or replace each of
    ''' them.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvLogReadRecordWVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogReadRecordWVB86(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, recordNum As Integer, trialOrProgressStepNum As Integer, ByRef time As Integer, ByRef valueWithoutPenalties As Double, ByRef valueWithPenalties As Double, ByRef trialNum As Integer, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray1() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray2() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray3() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef geneArray() As Double, ByRef extraData As ExtraLogDataType) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvLogReadRecordWVB", ExactSpelling:=True, SetLastError:=True)>
    Public Shared Function EvLogReadRecordWVB64(<MarshalAs(UnmanagedType.BStr)> ByRef logFileName As String, recordNum As Integer, trialOrProgressStepNum As Integer, ByRef time As Integer, ByRef valueWithoutPenalties As Double, ByRef valueWithPenalties As Double, ByRef trialNum As Integer, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray1() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray2() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef constraintArray3() As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> ByRef geneArray() As Double, ByRef extraData As ExtraLogDataType) As Integer
    End Function

    ''' <summary>
    ''' operName is marshalled as a null-terminated ANSI copy (LPStr) made for this call. Characters
    ''' with no equivalent in the ANSI code page may not survive that conversion.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvOperGetIndexFromName", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvOperGetIndexFromName86(<MarshalAs(UnmanagedType.LPStr)> operName As String) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvOperGetIndexFromName", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvOperGetIndexFromName64(<MarshalAs(UnmanagedType.LPStr)> operName As String) As Short
    End Function

    ''' <summary>
    ''' The EntryPoint is EvOrgGetResult2, while the managed names drop the 2. The native export
    ''' name is the one that binds. The two values and the flag are written through the caller's
    ''' addresses.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvOrgGetResult2", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvOrgGetResult86(thePopHandle As Integer, orgNum As Integer, ByRef objectiveValueWithPenalties As Double, ByRef objectiveValueWithoutPenalties As Double, ByRef theFlag As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvOrgGetResult2", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvOrgGetResult64(thePopHandle As Integer, orgNum As Integer, ByRef objectiveValueWithPenalties As Double, ByRef objectiveValueWithoutPenalties As Double, ByRef theFlag As Short) As Short
    End Function

    ''' <summary>
    ''' theGenes is a single ByRef Double, so native code receives only an address and no length.
    ''' How many values it writes there cannot be seen from this declaration.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvOrgGetGenes", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvOrgGetGenes86(thePopHandle As Integer, orgNum As Integer, ByRef theGenes As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvOrgGetGenes", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvOrgGetGenes64(thePopHandle As Integer, orgNum As Integer, ByRef theGenes As Double) As Short
    End Function

    ''' <summary>
    ''' Uses the same single-address pattern: the wrapper passes theGenes(0), and the Short status
    ''' is the only result.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopConstructEvalOrg", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopConstructEvalOrg86(popHandle As Integer, ByRef theGenes As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopConstructEvalOrg", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopConstructEvalOrg64(popHandle As Integer, ByRef theGenes As Double) As Short
    End Function

    ''' <summary>
    ''' thePopHandle is the output and the Short return value is the status. EV_INVALID_POP_HANDLE
    ''' (-1) is the value listed above for a population that could not be created.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopCreate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopCreate86(numOrganisms As Integer, numAdjustableGroups As Integer, minMaxClosest As Short, targetVal As Double, seed As Integer, ByRef thePopHandle As Integer) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopCreate", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopCreate64(numOrganisms As Integer, numAdjustableGroups As Integer, minMaxClosest As Short, targetVal As Double, seed As Integer, ByRef thePopHandle As Integer) As Short
    End Function

    ''' <summary>
    ''' SolvingMethod crosses as an ANSI LPStr. The original gene values cross as the address of a
    ''' first Double, with their count supplied separately in numGenes.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopDefineChromosome", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopDefineChromosome86(thePopHandle As Integer, AdjustableGroupNum As Integer, <MarshalAs(UnmanagedType.LPStr)> SolvingMethod As String, numGenes As Integer, ByRef theOriginalValues As Double) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopDefineChromosome", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopDefineChromosome64(thePopHandle As Integer, AdjustableGroupNum As Integer, <MarshalAs(UnmanagedType.LPStr)> SolvingMethod As String, numGenes As Integer, ByRef theOriginalValues As Double) As Short
    End Function

    ''' <summary>
    ''' Takes only the population handle and returns a Short status.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopDestroy", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopDestroy86(thePopHandle As Integer) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopDestroy", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopDestroy64(thePopHandle As Integer) As Short
    End Function

    ''' <summary>
    ''' The recalc count and the trial count come back as Double, which holds whole numbers exactly
    ''' up to 2^53.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetRecalcCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetRecalcCount86(thePopHandle As Integer) As Double
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetRecalcCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetRecalcCount64(thePopHandle As Integer) As Double
    End Function

    ''' <summary>
    ''' Returns the run status as a Short, which EvPopGetRunStatus converts to EvRunStatus.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetRunStatus", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetRunStatus86(popHandle As Integer) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetRunStatus", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetRunStatus64(popHandle As Integer) As Short
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetSeed", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetSeed86(popHandle As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetSeed", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetSeed64(popHandle As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns an Integer timer value. EvPopSetTimerState, below, switches the timer with a Short
    ''' state.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetTimerValue", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetTimerValue86(popHandle As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetTimerValue", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetTimerValue64(popHandle As Integer) As Integer
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetTrialCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetTrialCount86(thePopHandle As Integer) As Double
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopGetTrialCount", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopGetTrialCount64(thePopHandle As Integer) As Double
    End Function

    ''' <summary>
    ''' Returns a Short, which the wrapper passes on without any Boolean conversion.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopIsValid", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopIsValid86(popHandle As Integer) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopIsValid", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopIsValid64(popHandle As Integer) As Short
    End Function

    ''' <summary>
    ''' Lock and Unlock are Subs with no status, so their wrappers can log only that the call
    ''' returned.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopLock", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvPopLock86(popHandle As Integer)
    End Sub

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopLock", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvPopLock64(popHandle As Integer)
    End Sub

    ''' <summary>
    ''' penaltyList is by value here, unlike the log arrays. The SafeArray goes in, but a
    ''' replacement array cannot come back. extraData and returnedFlags are by reference and are
    ''' written in place.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopReturnResult", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopReturnResult86(popHandle As Integer, objectiveFunctionResult As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> penaltyList() As Double, ByRef extraData As ExtraLogDataType, ByRef returnedFlags As Integer) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopReturnResult", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopReturnResult64(popHandle As Integer, objectiveFunctionResult As Double, <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_R8)> penaltyList() As Double, ByRef extraData As ExtraLogDataType, ByRef returnedFlags As Integer) As Short
    End Function

    ''' <summary>
    ''' runStatus is a Short. EvPopSetRunStatus converts the EvRunStatus enum to it with CType.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopSetRunStatus", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopSetRunStatus86(popHandle As Integer, runStatus As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopSetRunStatus", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopSetRunStatus64(popHandle As Integer, runStatus As Short) As Short
    End Function

    ''' <summary>
    ''' timerState is a Short. PopTimer sends 1 to switch the timer on and 0 to switch it off.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopSetTimerState", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopSetTimerState86(popHandle As Integer, timerState As Short) As Short
    End Function

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopSetTimerState", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Function EvPopSetTimerState64(popHandle As Integer, timerState As Short) As Short
    End Function

    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvPopUnlock", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvPopUnlock86(popHandle As Integer)
    End Sub

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvPopUnlock", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvPopUnlock64(popHandle As Integer)
    End Sub

    ''' <summary>
    ''' A Sub that takes a Short mode and returns no status.
    ''' </summary>
    <DllImport(DLL_NAME_x86, CharSet:=CharSet.Ansi, EntryPoint:="EvSetProgramMode", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvSetProgramMode86(evolverOrRiskOpt As Short)
    End Sub

    <DllImport(DLL_NAME_x64, CharSet:=CharSet.Ansi, EntryPoint:="EvSetProgramMode", ExactSpelling:=True, SetLastError:=True)>
    Private Shared Sub EvSetProgramMode64(evolverOrRiskOpt As Short)
    End Sub

    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================
    '               Do not remove the above! They are used by the Release Manager to determine 32 versus 64 bit!
    '=============================================================================================================================================
    '=============================================================================================================================================
    '=============================================================================================================================================

    Public Shared Sub InitializeLibrary(p_Context As ProductContext)
        ' Must run before any wrapper. It loads the DLL matching the process bitness from the
        ' system directory by full path. The later DllImport calls name only the file, so Windows
        ' resolves them to this module already in memory instead of searching the default DLL
        ' paths.
        Dim s As String = ProductInfo.GalvatorSystemDirectory
        ' The file name chosen here must equal DLL_NAME_x64 or DLL_NAME_x86. A 32-bit process gets
        ' the _x86 file and a 64-bit process the _x64 file.
        If (Environment.Is64BitProcess) Then
            s &= "\EvLib8_x64.dll"
        Else
            s &= "\EvLib8_x86.dll"
        End If

        ' A missing file is reported before anything is loaded. The FileNotFoundException carries
        ' the full path as its message: the system directory, a backslash, and the DLL's file
        ' name.
        If Not System.IO.File.Exists(s) Then
            Throw New System.IO.FileNotFoundException(s)
        End If

        ' LoadLibraryA is declared with VBByRefStr, so s goes out as an ANSI character buffer. The
        ' module handle it returns is not stored. What matters to the later calls is that the
        ' module is now loaded in the process.
        LoadLibrary(s)

        Dim debugFlag As Short
        ' The log bit is the only debug flag this method ever requests. With the context's debug
        ' log off, the native library gets zero flags.
        If p_Context.DebugLog.Enabled Then
            debugFlag = EV_DEBUG_LOG
        Else
            debugFlag = 0
        End If

        Dim evolverEdition As ProductEdition
        Dim theProduct As Product = p_Context.Product
        Dim theLanguage As Language = p_Context.Language
        ' Reading the license edition may throw. Any exception falls back to
        ' ProductEdition.Industrial, so native initialization still receives an edition value.
        Try
            evolverEdition = p_Context.License.Edition
        Catch ex As Exception
            evolverEdition = ProductEdition.Industrial
        End Try

        ' baseIndex is fixed at 0 here. The product, edition and language enums widen to the
        ' Integer parameters of the EvInit import for the current bitness.
        If Environment.Is64BitProcess Then
            EvInit64(0, debugFlag, theProduct, evolverEdition, theLanguage)
        Else
            EvInit86(0, debugFlag, theProduct, evolverEdition, theLanguage)
        End If
    End Sub

    ''' <summary>
    ''' Calls the native EvFree for the current bitness and does no debug logging. Despite its name,
    ''' it does not call the Windows FreeLibrary, so the module InitializeLibrary loaded stays in
    ''' the process.
    ''' </summary>
    Public Shared Sub FreeLibrary()
        If Environment.Is64BitProcess Then
            EvFree64()
        Else
            EvFree86()
        End If
    End Sub

    ''' <summary>
    ''' Logs the failure through LogEvLibError first, so the debug log records it even for the
    ''' special case below, and then always throws. p_NewLongErrorCodes chooses which native text
    ''' lookup EvLibErrorDescription uses. The same description is therefore fetched twice, once for
    ''' the log and once for the exception message.
    ''' </summary>
    Public Shared Sub ThrowEvLibException(p_Context As ProductContext, p_Method As String, p_EvLibMethod As String, p_ErrorCode As Int32, Optional p_NewLongErrorCodes As Boolean = False)
        LogEvLibError(p_Context, p_Method, p_EvLibMethod, p_ErrorCode, p_NewLongErrorCodes)

        ' Checked against the raw code before any text lookup. The same number -14 triggers this
        ' branch whether or not p_NewLongErrorCodes is set.
        If (p_ErrorCode = EV_INVALID_CONSTRAINTS) Then
            'Invalid constraints; most probably due to publishing a project with invalid constraint names
            Throw New PalDisplayableException(Localization.UTStr("Invalid project or schedule constraints or invalid group names."))
        End If
        Dim ErrorMsg As String = EvLibErrorDescription(p_ErrorCode, p_NewLongErrorCodes)

        ' For example, p_Method "Run", p_EvLibMethod "EvPopCreate", code -9 and text "X" give
        ' "Error in method: Run, EvLib method: EvPopCreate, error number:-9, error message: X". An
        ' empty text drops the whole ", error message:" part.
        Throw New PalException("Error in method: " & p_Method & ", EvLib method: " & p_EvLibMethod & ", error number:" & p_ErrorCode & If(ErrorMsg.Length > 0, ", error message: " & ErrorMsg, ""))
    End Sub

    ''' <summary>
    ''' Appends the native short-code text directly to the caller's prefix, so the prefix should end
    ''' with its own separator, for example "Could not start: ". Unlike ThrowEvLibException, it
    ''' neither logs nor singles out any code, and it always uses the short-code lookup.
    ''' </summary>
    Public Shared Sub ThrowUserFriendlyEvLibException(p_BeginningOfErrorMessage As String, p_ErrorCode As Int32)
        Dim ErrorMsg As String = EvLibErrorDescription(p_ErrorCode)
        Throw New PalDisplayableException(p_BeginningOfErrorMessage & ErrorMsg)
    End Sub

    ''' <summary>
    ''' Returns native text for a status code. Every native call sits inside a Try whose Catch
    ''' discards the exception, so this method does not throw for a native failure. Callers get the
    ''' empty starting string, or whatever was assigned before the failure.
    ''' </summary>
    Public Shared Function EvLibErrorDescription(p_ErrorCode As Int32, Optional p_NewLongErrorCodes As Boolean = False) As String
        Dim ErrorMsg As String = ""
        Try
            ' Long codes go through EvGetExceptionInfo, which produces three separate strings that
            ' are joined into one line. Short codes go through EvGetErrorText after the Int32 is
            ' narrowed to Short.
            If p_NewLongErrorCodes Then
                ' The three outputs start as empty strings so each holds a valid String before
                ' native code fills them.
                Dim lExceptionName As String = ""
                Dim lMethodName As String = ""
                Dim lMessage As String = ""
                Dim lResult As Int32
                If Environment.Is64BitProcess Then
                    lResult = EvGetExceptionInfo64(p_ErrorCode, lExceptionName, lMethodName, lMessage)
                Else
                    lResult = EvGetExceptionInfo86(p_ErrorCode, lExceptionName, lMethodName, lMessage)
                End If
                If lResult <> NOERROR Then
                    ErrorMsg = "Exception Name=" & lExceptionName & ", Method Name=" & lMethodName & ", Message=" & lMessage
                End If
            Else
                If Environment.Is64BitProcess Then
                    ' errMsg is ByRef through the import, so the native text replaces the empty
                    ' initial value in ErrorMsg itself.
                    EvGetErrorText64(CType(p_ErrorCode, Short), ErrorMsg)
                Else
                    EvGetErrorText86(CType(p_ErrorCode, Short), ErrorMsg)
                End If
            End If
        Catch ex As Exception

        End Try
        Return ErrorMsg
    End Function

    ''' <summary>
    ''' Public, so callers can record a failure in the debug log without throwing. It writes the
    ''' method names, code and native text as framed text.
    ''' </summary>
    Public Shared Sub LogEvLibError(p_Context As ProductContext, p_Method As String, p_EvLibMethod As String, p_ErrorCode As Int32, Optional p_NewLongErrorCodes As Boolean = False)
        Dim ErrorMsg As String = EvLibErrorDescription(p_ErrorCode, p_NewLongErrorCodes)
        Dim LogText As String = "Error in method: " & p_Method & ", EvLib method: " & p_EvLibMethod & ", error number:" & p_ErrorCode & ErrorMsg
        p_Context.DebugLog.WriteFramedText(LogText, True, True, False)
    End Sub

    ''' <summary>
    ''' The template for the wrappers that follow: log the call, pick the 64-bit or 32-bit import
    ''' with Environment.Is64BitProcess, log the result, and return the native status unchanged.
    ''' MethodBase.GetCurrentMethod runs by reflection on each log line and yields the wrapper's own
    ''' name, here "EvChrOperAdd". Nothing is checked or thrown; callers compare the Short with
    ''' NOERROR and can pass a failing code to ThrowEvLibException.
    ''' </summary>
    Public Shared Function EvChrOperAdd(p_Context As ProductContext, popHandle As Integer, chromosomeNum As Integer, operIndex As Short) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvChrOperAdd64(popHandle, chromosomeNum, operIndex)
        Else
            returnVal = EvChrOperAdd86(popHandle, chromosomeNum, operIndex)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the rate itself rather than a status. The log line formats the Double with ToString,
    ''' which follows the current culture, so 0.5 may appear as 0,5.
    ''' </summary>
    Public Shared Function EvChrGetCrossoverRate(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer) As Double
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Double
        If Environment.Is64BitProcess Then
            returnVal = EvChrGetCrossoverRate64(thePopHandle, AdjustableGroupNum)
        Else
            returnVal = EvChrGetCrossoverRate86(thePopHandle, AdjustableGroupNum)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The private core shared by the three EvChrSetConstraints_* wrappers, which differ only in
    ''' how they fill SharedConstraintsType. Its log lines always say "EvChrSetConstraints", because
    ''' GetCurrentMethod reports this method and not the public caller.
    ''' </summary>
    Private Shared Function EvChrSetConstraints(p_Context As ProductContext, thePopHandle As Integer, chromosomeNum As Integer, ByRef theParameters As SharedConstraintsType, theTable() As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            ' With no table, VB converts Nothing to a Double of 0 for the ByRef parameter. The
            ' native side therefore receives the address of a temporary holding zero.
            If (theTable Is Nothing) Then
                returnVal = EvChrSetConstraints64(thePopHandle, chromosomeNum, theParameters, Nothing)
            Else
                ' A non-Nothing table must have at least one element, because theTable(0) is read
                ' here; an empty array throws IndexOutOfRangeException before any native call.
                ' Passing element 0 by reference gives the native side the address where the
                ' contiguous table begins.
                returnVal = EvChrSetConstraints64(thePopHandle, chromosomeNum, theParameters, theTable(0))
            End If
        Else
            If (theTable Is Nothing) Then
                returnVal = EvChrSetConstraints86(thePopHandle, chromosomeNum, theParameters, Nothing)
            Else
                returnVal = EvChrSetConstraints86(thePopHandle, chromosomeNum, theParameters, theTable(0))
            End If
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Copies NumGroups into Val1 and AllGroupsMustBePresentInChromosome into Val2. For example, 4
    ''' groups with the flag set to 1 reach the native side as Val1=4 and Val2=1. theParameters is
    ''' ByRef but is only read.
    ''' </summary>
    Public Shared Function EvChrSetConstraints_Grouping(p_Context As ProductContext, thePopHandle As Integer, chromosomeNum As Integer, ByRef theParameters As GroupingConstraintsType, theTable() As Double) As Short
        Dim sharedParameters As SharedConstraintsType
        sharedParameters.Val1 = theParameters.NumGroups
        sharedParameters.Val2 = theParameters.AllGroupsMustBePresentInChromosome
        Return EvChrSetConstraints(p_Context, thePopHandle, chromosomeNum, sharedParameters, theTable)
    End Function

    ''' <summary>
    ''' Maps numRows to Val1 and numCols to Val2 before the shared native call. theParameters is
    ''' ByRef but is left unchanged.
    ''' </summary>
    Public Shared Function EvChrSetConstraints_Project(p_Context As ProductContext, thePopHandle As Integer, chromosomeNum As Integer, ByRef theParameters As ProjectConstraintsType, theTable() As Double) As Short
        Dim sharedParameters As SharedConstraintsType
        sharedParameters.Val1 = theParameters.numRows
        sharedParameters.Val2 = theParameters.numCols
        Return EvChrSetConstraints(p_Context, thePopHandle, chromosomeNum, sharedParameters, theTable)
    End Function

    ''' <summary>
    ''' Maps numRows to Val1 and NumTimeBlocks to Val2. The table entries are the kind of values the
    ''' EV_SCHEDULE_* constants describe.
    ''' </summary>
    Public Shared Function EvChrSetConstraints_Schedule(p_Context As ProductContext, thePopHandle As Integer, chromosomeNum As Integer, ByRef theParameters As ScheduleConstraintsType, theTable() As Double) As Short
        Dim sharedParameters As SharedConstraintsType
        sharedParameters.Val1 = theParameters.numRows
        sharedParameters.Val2 = theParameters.NumTimeBlocks
        Return EvChrSetConstraints(p_Context, thePopHandle, chromosomeNum, sharedParameters, theTable)
    End Function

    ''' <summary>
    ''' A status-returning setter following the log, dispatch, log pattern. theRate passes through
    ''' with no range check here, and the code list above includes EV_INVALID_CROSSOVER_RATE (-41).
    ''' </summary>
    Public Shared Function EvChrSetCrossoverRate(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, theRate As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvChrSetCrossoverRate64(thePopHandle, AdjustableGroupNum, theRate)
        Else
            returnVal = EvChrSetCrossoverRate86(thePopHandle, AdjustableGroupNum, theRate)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Sends mode and rate together and returns the native status unchanged. The code list above
    ''' includes EV_INVALID_MUTATION_MODE (-43) and EV_INVALID_MUTATION_RATE (-40).
    ''' </summary>
    Public Shared Function EvChrSetMutationMode(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, theMode As Short, theRate As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvChrSetMutationMode64(thePopHandle, AdjustableGroupNum, theMode, theRate)
        Else
            returnVal = EvChrSetMutationMode86(thePopHandle, AdjustableGroupNum, theMode, theRate)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Both outputs are ByRef all the way to the import, so the native side writes directly into
    ''' the caller's own variables. Only the status is logged, not the mode or the rate.
    ''' </summary>
    Public Shared Function EvChrGetMutationMode(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, ByRef mutationMode As Short, ByRef mutationRate As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvChrGetMutationMode64(thePopHandle, AdjustableGroupNum, mutationMode, mutationRate)
        Else
            returnVal = EvChrGetMutationMode86(thePopHandle, AdjustableGroupNum, mutationMode, mutationRate)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the Double straight from native code and logs it. No status code exists for this
    ''' call.
    ''' </summary>
    Public Shared Function EvChrGetCurrentMutationRate(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer) As Double
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Double
        If Environment.Is64BitProcess Then
            returnVal = EvChrGetCurrentMutationRate64(thePopHandle, AdjustableGroupNum)
        Else
            returnVal = EvChrGetCurrentMutationRate86(thePopHandle, AdjustableGroupNum)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Calls the EvOrgGetResult2 export. The penalised value, the unpenalised value and the flag
    ''' are written into the caller's variables, and only the Short status is logged.
    ''' </summary>
    Public Shared Function EvOrgGetResult(p_Context As ProductContext, thePopHandle As Integer, orgNum As Integer, ByRef objectiveValueWithPenalties As Double, ByRef objectiveValueWithoutPenalties As Double, ByRef theFlag As Short) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvOrgGetResult64(thePopHandle, orgNum, objectiveValueWithPenalties, objectiveValueWithoutPenalties, theFlag)
        Else
            returnVal = EvOrgGetResult86(thePopHandle, orgNum, objectiveValueWithPenalties, objectiveValueWithoutPenalties, theFlag)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' theGenes is forwarded by reference unchanged, so the native side writes through whatever
    ''' storage the caller names. The wrapper knows no gene count.
    ''' </summary>
    Public Shared Function EvOrgGetGenes(p_Context As ProductContext, thePopHandle As Integer, orgNum As Integer, ByRef theGenes As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvOrgGetGenes64(thePopHandle, orgNum, theGenes)
        Else
            returnVal = EvOrgGetGenes86(thePopHandle, orgNum, theGenes)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' All four coordinates go to native code unchecked, so the returned Short is the only signal
    ''' that one of them is out of range.
    ''' </summary>
    Public Shared Function EvGeneSetValue(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, orgNum As Integer, geneNum As Integer, geneValue As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvGeneSetValue64(thePopHandle, AdjustableGroupNum, orgNum, geneNum, geneValue)
        Else
            returnVal = EvGeneSetValue86(thePopHandle, AdjustableGroupNum, orgNum, geneNum, geneValue)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' geneValue is written in place through the ByRef chain down to the native export. The value
    ''' itself is not logged.
    ''' </summary>
    Public Shared Function EvGeneGetValue(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, orgNum As Integer, geneNum As Integer, ByRef geneValue As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvGeneGetValue64(thePopHandle, AdjustableGroupNum, orgNum, geneNum, geneValue)
        Else
            returnVal = EvGeneGetValue86(thePopHandle, AdjustableGroupNum, orgNum, geneNum, geneValue)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' mustBeInteger passes through as a Short, so the caller chooses its numeric value. The order
    ''' of minValue and maxValue must be kept, because only position binds them.
    ''' </summary>
    Public Shared Function EvGeneSetRange(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, geneNum As Integer, minValue As Double, maxValue As Double, mustBeInteger As Short) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvGeneSetRange64(thePopHandle, AdjustableGroupNum, geneNum, minValue, maxValue, mustBeInteger)
        Else
            returnVal = EvGeneSetRange86(thePopHandle, AdjustableGroupNum, geneNum, minValue, maxValue, mustBeInteger)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The three outputs are written directly into the caller's variables. mustBeInteger stays a
    ''' Short rather than being converted to Boolean.
    ''' </summary>
    Public Shared Function EvGeneGetRange(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, geneNum As Integer, ByRef minValue As Double, ByRef maxValue As Double, ByRef mustBeInteger As Short) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvGeneGetRange64(thePopHandle, AdjustableGroupNum, geneNum, minValue, maxValue, mustBeInteger)
        Else
            returnVal = EvGeneGetRange86(thePopHandle, AdjustableGroupNum, geneNum, minValue, maxValue, mustBeInteger)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The file name and arrays are taken ByVal here. Although the import declares them ByRef, any
    ''' array the native side hands back replaces only this method's local references and never
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function EvLogCreateWVB(p_Context As ProductContext, logFileName As String, ChromosomeInfoVB() As ChromosomeInfoVB, ConstraintInfoVB() As ConstraintInfoVB, extraDataSizeVB As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogCreateWVB64(logFileName, ChromosomeInfoVB, ConstraintInfoVB, extraDataSizeVB)
        Else
            returnVal = EvLogCreateWVB86(logFileName, ChromosomeInfoVB, ConstraintInfoVB, extraDataSizeVB)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' logFileName is ByRef all the way through, so a BSTR changed by native code would also update
    ''' the caller's string.
    ''' </summary>
    Public Shared Function EvLogDeleteWVB(p_Context As ProductContext, ByRef logFileName As String) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogDeleteWVB64(logFileName)
        Else
            returnVal = EvLogDeleteWVB86(logFileName)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' geneName is the only output. logFileName is ByVal in this wrapper, so only the name comes
    ''' back to the caller.
    ''' </summary>
    Public Shared Function EvLogGetAdjustableVariableNameWVB(p_Context As ProductContext, logFileName As String, geneNum As Integer, ByRef geneName As String) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogGetAdjustableVariableNameWVB64(logFileName, geneNum, geneName)
        Else
            returnVal = EvLogGetAdjustableVariableNameWVB86(logFileName, geneNum, geneName)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The native flag first arrives in a local Short, because the import uses a 2-byte integer
    ''' where the caller wants a Boolean.
    ''' </summary>
    Public Shared Function EvLogGetConstraintInfoWVB(p_Context As ProductContext, logFileName As String, constraintNum As Integer, ByRef constraintName As String, ByRef hardOrSoft As Integer, ByRef ReportedAsNumber As Boolean) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        Dim tempReportedAsNumber As Short
        If Environment.Is64BitProcess Then
            returnVal = EvLogGetConstraintInfoWVB64(logFileName, constraintNum, constraintName, hardOrSoft, tempReportedAsNumber)
        Else
            returnVal = EvLogGetConstraintInfoWVB86(logFileName, constraintNum, constraintName, hardOrSoft, tempReportedAsNumber)
        End If
        ' CBool maps 0 to False and any other value, 1 or -1 alike, to True.
        ReportedAsNumber = CBool(tempReportedAsNumber)
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The four counts pass by reference straight through to the import and are written into the
    ''' caller's variables. Only the status is logged.
    ''' </summary>
    Public Shared Function EvLogGetCountsWVB(p_Context As ProductContext, logFileName As String, ByRef numChromosomes As Integer, ByRef numGenesPerOrganism As Integer, ByRef numConstraints As Integer, ByRef extraDataSize As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogGetCountsWVB64(logFileName, numChromosomes, numGenesPerOrganism, numConstraints, extraDataSize)
        Else
            returnVal = EvLogGetCountsWVB86(logFileName, numChromosomes, numGenesPerOrganism, numConstraints, extraDataSize)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the trial count and progress-step count by reference for the named log file.
    ''' </summary>
    Public Shared Function EvLogGetRecordCountsWVB(p_Context As ProductContext, logFileName As String, ByRef trialCount As Integer, ByRef progressStepCount As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogGetRecordCountsWVB64(logFileName, trialCount, progressStepCount)
        Else
            returnVal = EvLogGetRecordCountsWVB86(logFileName, trialCount, progressStepCount)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Same as EvLogGetRecordCountsWVB, with a constrainingValueIndex input between the two outputs
    ''' in the order the native export expects.
    ''' </summary>
    Public Shared Function EvLogGetRecordCounts2WVB(p_Context As ProductContext, logFileName As String, ByRef trialCount As Integer, constrainingValueIndex As Integer, ByRef progressStepCount As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogGetRecordCounts2WVB64(logFileName, trialCount, constrainingValueIndex, progressStepCount)
        Else
            returnVal = EvLogGetRecordCounts2WVB86(logFileName, trialCount, constrainingValueIndex, progressStepCount)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Every output, each array included, is ByRef up to the caller. Arrays the native side creates
    ''' or resizes therefore replace the caller's array variables on return. recordNum and
    ''' trialOrProgressStepNum are the only inputs besides the file name.
    ''' </summary>
    Public Shared Function EvLogReadRecordWVB(p_Context As ProductContext,
                     logFileName As String,
                     recordNum As Integer,
                     trialOrProgressStepNum As Integer,
                     ByRef time As Integer,
                     ByRef valueWithoutPenalties As Double,
                     ByRef valueWithPenalties As Double,
                     ByRef trialNum As Integer,
                     ByRef constraintArray1() As Double,
                     ByRef constraintArray2() As Double,
                     ByRef constraintArray3() As Double,
                     ByRef geneArray() As Double,
                     ByRef extraData As ExtraLogDataType) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogReadRecordWVB64(logFileName, recordNum, trialOrProgressStepNum, time, valueWithoutPenalties, valueWithPenalties, trialNum, constraintArray1, constraintArray2, constraintArray3, geneArray, extraData)
        Else
            returnVal = EvLogReadRecordWVB86(logFileName, recordNum, trialOrProgressStepNum, time, valueWithoutPenalties, valueWithPenalties, trialNum, constraintArray1, constraintArray2, constraintArray3, geneArray, extraData)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Every parameter of this write wrapper, the arrays and extraData included, is ByVal. The
    ''' caller's ExtraLogDataType is copied into a local before the import takes that local by
    ''' reference, so nothing written back reaches the caller.
    ''' </summary>
    Public Shared Function EvLogWriteRecordWVB(p_Context As ProductContext, logFileName As String, isNewBest As Integer,
                    time As Integer,
                    valueWithoutPenalties As Double,
                    valueWithPenalties As Double,
                    constraintArray1() As Double,
                    constraintArray2() As Double,
                    constraintArray3() As Double,
                    geneArray() As Double,
                    extraData As ExtraLogDataType) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogWriteRecordWVB64(logFileName, isNewBest, time, valueWithoutPenalties, valueWithPenalties, constraintArray1, constraintArray2, constraintArray3, geneArray, extraData)
        Else
            returnVal = EvLogWriteRecordWVB86(logFileName, isNewBest, time, valueWithoutPenalties, valueWithPenalties, constraintArray1, constraintArray2, constraintArray3, geneArray, extraData)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Same as EvLogWriteRecordWVB, except that an Integer array of indices replaces the isNewBest
    ''' Integer.
    ''' </summary>
    Public Shared Function EvLogWriteRecord2WVB(p_Context As ProductContext, logFileName As String, newBestConstrainingValueIndices() As Integer,
                    time As Integer,
                    valueWithoutPenalties As Double,
                    valueWithPenalties As Double,
                    constraintArray1() As Double,
                    constraintArray2() As Double,
                    constraintArray3() As Double,
                    geneArray() As Double,
                    extraData As ExtraLogDataType) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvLogWriteRecord2WVB64(logFileName, newBestConstrainingValueIndices, time, valueWithoutPenalties, valueWithPenalties, constraintArray1, constraintArray2, constraintArray3, geneArray, extraData)
        Else
            returnVal = EvLogWriteRecord2WVB86(logFileName, newBestConstrainingValueIndices, time, valueWithoutPenalties, valueWithPenalties, constraintArray1, constraintArray2, constraintArray3, geneArray, extraData)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The constant list names EV_INVALID_OPERATOR_NAME (-6) for a name that cannot be found. Any
    ''' other result can go straight to EvChrOperAdd as its Short operIndex.
    ''' </summary>
    Public Shared Function EvOperGetIndexFromName(p_Context As ProductContext, operName As String) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvOperGetIndexFromName64(operName)
        Else
            returnVal = EvOperGetIndexFromName86(operName)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The only wrapper that logs its inputs. The second log line also prints thePopHandle after
    ''' the call, so a failed creation shows both the status and whatever handle value the native
    ''' side left behind.
    ''' </summary>
    Public Shared Function EvPopCreate(p_Context As ProductContext, numOrganisms As Integer, numAdjustableGroups As Integer, minMaxClosest As Short, targetVal As Double, seed As Integer, ByRef thePopHandle As Integer) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & " with numOrganisms=" & numOrganisms & ", numAdjustableGroups=" & numAdjustableGroups & ", minMaxClosest=" & minMaxClosest & ", targetVal=" & targetVal & ", seed=" & seed & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopCreate64(numOrganisms, numAdjustableGroups, minMaxClosest, targetVal, seed, thePopHandle)
        Else
            returnVal = EvPopCreate86(numOrganisms, numAdjustableGroups, minMaxClosest, targetVal, seed, thePopHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString & ", thePopHandle=" & thePopHandle, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' theGenes is declared ByRef, but the array reference itself is never changed. Only the
    ''' address of element 0 reaches native code, and an empty array throws IndexOutOfRangeException
    ''' before the call.
    ''' </summary>
    Public Shared Function EvPopConstructEvalOrg(p_Context As ProductContext, popHandle As Integer, ByRef theGenes() As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopConstructEvalOrg64(popHandle, theGenes(0))
        Else
            returnVal = EvPopConstructEvalOrg86(popHandle, theGenes(0))
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' numGenes and theOriginalValues are passed independently, with no comparison against the
    ''' array length, so keeping them consistent falls to the caller. Element 0 must exist, or the
    ''' call throws before reaching native code.
    ''' </summary>
    Public Shared Function EvPopDefineChromosome(p_Context As ProductContext, thePopHandle As Integer, AdjustableGroupNum As Integer, SolvingMethod As String, numGenes As Integer, theOriginalValues() As Double) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopDefineChromosome64(thePopHandle, AdjustableGroupNum, SolvingMethod, numGenes, theOriginalValues(0))
        Else
            returnVal = EvPopDefineChromosome86(thePopHandle, AdjustableGroupNum, SolvingMethod, numGenes, theOriginalValues(0))
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Follows the standard pattern and returns the native status for the handle.
    ''' </summary>
    Public Shared Function EvPopDestroy(p_Context As ProductContext, thePopHandle As Integer) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopDestroy64(thePopHandle)
        Else
            returnVal = EvPopDestroy86(thePopHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The count is logged through Double.ToString and returned as a Double, with no status code.
    ''' </summary>
    Public Shared Function EvPopGetRecalcCount(p_Context As ProductContext, thePopHandle As Integer) As Double
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Double
        If Environment.Is64BitProcess Then
            returnVal = EvPopGetRecalcCount64(thePopHandle)
        Else
            returnVal = EvPopGetRecalcCount86(thePopHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' CType accepts any Short, so a native value outside 0 to 11 becomes an unnamed EvRunStatus
    ''' that logs as its digits, for example "12". Callers comparing with the named members should
    ''' expect that case.
    ''' </summary>
    Public Shared Function EvPopGetRunStatus(p_Context As ProductContext, popHandle As Integer) As EvRunStatus
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As EvRunStatus
        If Environment.Is64BitProcess Then
            returnVal = CType(EvPopGetRunStatus64(popHandle), EvRunStatus)
        Else
            returnVal = CType(EvPopGetRunStatus86(popHandle), EvRunStatus)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the population's seed as an Integer straight from native code, with no status.
    ''' </summary>
    Public Shared Function EvPopGetSeed(p_Context As ProductContext, thePopHandle As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvPopGetSeed64(thePopHandle)
        Else
            returnVal = EvPopGetSeed86(thePopHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the Integer timer value. Whether the timer is running is controlled separately
    ''' through EvPopSetTimerState or PopTimer.
    ''' </summary>
    Public Shared Function EvPopGetTimerValue(p_Context As ProductContext, thePopHandle As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Integer
        If Environment.Is64BitProcess Then
            returnVal = EvPopGetTimerValue64(thePopHandle)
        Else
            returnVal = EvPopGetTimerValue86(thePopHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the trial count as a Double, logged through ToString, with no status code.
    ''' </summary>
    Public Shared Function EvPopGetTrialCount(p_Context As ProductContext, thePopHandle As Integer) As Double
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Double
        If Environment.Is64BitProcess Then
            returnVal = EvPopGetTrialCount64(thePopHandle)
        Else
            returnVal = EvPopGetTrialCount86(thePopHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the native Short unchanged. No conversion to Boolean is made here.
    ''' </summary>
    Public Shared Function EvPopIsValid(p_Context As ProductContext, popHandle As Integer) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopIsValid64(popHandle)
        Else
            returnVal = EvPopIsValid86(popHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Nothing in this class pairs EvPopLock with EvPopUnlock, and there is no Try/Finally here.
    ''' Any pairing, including when an exception occurs, is up to the caller.
    ''' </summary>
    Public Shared Sub EvPopLock(p_Context As ProductContext, popHandle As Integer)
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        If Environment.Is64BitProcess Then
            EvPopLock64(popHandle)
        Else
            EvPopLock86(popHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned.", False)
    End Sub

    ''' <summary>
    ''' penaltyList is passed ByVal. extraData and returnedFlags are ByRef through to the import, so
    ''' the caller's structure and flags are updated in place.
    ''' </summary>
    Public Shared Function EvPopReturnResult(p_Context As ProductContext, popHandle As Integer, objectiveFunctionResult As Double, penaltyList() As Double, ByRef extraData As ExtraLogDataType, ByRef returnedFlags As Integer) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopReturnResult64(popHandle, objectiveFunctionResult, penaltyList, extraData, returnedFlags)
        Else
            returnVal = EvPopReturnResult86(popHandle, objectiveFunctionResult, penaltyList, extraData, returnedFlags)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' The enum is narrowed to Short with CType, and every EvRunStatus member, 0 through 11, fits.
    ''' </summary>
    Public Shared Function EvPopSetRunStatus(p_Context As ProductContext, popHandle As Integer, runStatus As EvRunStatus) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopSetRunStatus64(popHandle, CType(runStatus, Short))
        Else
            returnVal = EvPopSetRunStatus86(popHandle, CType(runStatus, Short))
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' timerState passes through unchanged. PopTimer is the Boolean front end to this method.
    ''' </summary>
    Public Shared Function EvPopSetTimerState(p_Context As ProductContext, popHandle As Integer, timerState As Short) As Short
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnVal As Short
        If Environment.Is64BitProcess Then
            returnVal = EvPopSetTimerState64(popHandle, timerState)
        Else
            returnVal = EvPopSetTimerState86(popHandle, timerState)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnVal.ToString, False)
        Return returnVal
    End Function

    ''' <summary>
    ''' Logs only "returned.", because the native unlock has no status to report.
    ''' </summary>
    Public Shared Sub EvPopUnlock(p_Context As ProductContext, popHandle As Integer)
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        If Environment.Is64BitProcess Then
            EvPopUnlock64(popHandle)
        Else
            EvPopUnlock86(popHandle)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned.", False)
    End Sub

    ''' <summary>
    ''' Reads the slot as a 4-byte Integer and treats exactly 1 as True; 0, -1 or any other value
    ''' reads as False. This matches EvWriteTempDataBoolean, which writes 1 and 0. The temp-data
    ''' helpers do no debug logging and return the value rather than a status.
    ''' </summary>
    Public Shared Function EvReadTempDataBoolean(cnum As Short) As Boolean
        Dim tempInt As Integer = EvReadTempDataInteger(cnum)
        Return (tempInt = 1)
    End Function

    ''' <summary>
    ''' theData starts at 0.0 and is filled through ByRef with 8 bytes, the size of a Double.
    ''' </summary>
    Public Shared Function EvReadTempDataDouble(cnum As Short) As Double
        Dim theData As Double
        If Environment.Is64BitProcess Then
            EvReadTempDataDouble64(cnum, theData, CType(8, Short))
        Else
            EvReadTempDataDouble86(cnum, theData, CType(8, Short))
        End If
        Return theData
    End Function

    ''' <summary>
    ''' Same as the Double read but with 4 bytes, the size of an Integer, and a starting value of 0.
    ''' </summary>
    Public Shared Function EvReadTempDataInteger(cnum As Short) As Integer
        Dim theData As Integer
        If Environment.Is64BitProcess Then
            EvReadTempDataInteger64(cnum, theData, CType(4, Short))
        Else
            EvReadTempDataInteger86(cnum, theData, CType(4, Short))
        End If
        Return theData
    End Function

    ''' <summary>
    ''' Stores True as 1 and False as 0 in an Integer slot. 1 is the only value
    ''' EvReadTempDataBoolean reads back as True.
    ''' </summary>
    Public Shared Sub EvWriteTempDataBoolean(cnum As Short, theBoolean As Boolean)
        Dim tempInt As Integer = If(theBoolean, 1, 0)
        EvWriteTempDataInteger(cnum, tempInt)
    End Sub

    ''' <summary>
    ''' x is a ByVal copy that is then passed by reference with a byte count of 8, so native code
    ''' reads the Double's bytes from this method's local.
    ''' </summary>
    Public Shared Sub EvWriteTempDataDouble(cnum As Short, x As Double)
        If Environment.Is64BitProcess Then
            EvWriteTempDataDouble64(cnum, x, CType(8, Short))
        Else
            EvWriteTempDataDouble86(cnum, x, CType(8, Short))
        End If
    End Sub

    ''' <summary>
    ''' Same as the Double write, with a byte count of 4 for the Integer.
    ''' </summary>
    Public Shared Sub EvWriteTempDataInteger(cnum As Short, x As Integer)
        If Environment.Is64BitProcess Then
            EvWriteTempDataInteger64(cnum, x, CType(4, Short))
        Else
            EvWriteTempDataInteger86(cnum, x, CType(4, Short))
        End If
    End Sub

    ''' <summary>
    ''' Forwards a Short mode. Since this is a Sub, only "returned." is logged afterwards.
    ''' </summary>
    Public Shared Sub EvSetProgramMode(p_Context As ProductContext, evolverOrRiskOpt As Short)
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        If Environment.Is64BitProcess Then
            EvSetProgramMode64(evolverOrRiskOpt)
        Else
            EvSetProgramMode86(evolverOrRiskOpt)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned.", False)
    End Sub

    ''' <summary>
    ''' Maps True to 1 and False to 0 for EvPopSetTimerState, which also does the logging. The Short
    ''' status that method returns is not passed on by PopTimer.
    ''' </summary>
    Public Shared Sub PopTimer(p_Context As ProductContext, popHandle As Integer, timerOn As Boolean)
        Dim i As Short
        If timerOn Then
            i = 1
        Else
            i = 0
        End If
        EvPopSetTimerState(p_Context, popHandle, i)
    End Sub

    ''' <summary>
    ''' Returns the gene count directly. Unlike most wrappers, its second log line leaves out the
    ''' value.
    ''' </summary>
    Public Shared Function EvChrGetGeneCount(p_Context As ProductContext, popHandle As Integer, chrIndex As Integer) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnValue As Integer
        If Environment.Is64BitProcess Then
            returnValue = EvChrGetGeneCount64(popHandle, chrIndex)
        Else
            returnValue = EvChrGetGeneCount86(popHandle, chrIndex)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned.", False)
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns an Integer from native code rather than a Short status. The constraint name crosses
    ''' as a BSTR.
    ''' </summary>
    Public Shared Function EvConstraintAddWVB(p_Context As ProductContext, popHandle As Integer, constraintName As String, hardOrSoft As Short) As Integer
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnValue As Integer
        If Environment.Is64BitProcess Then
            returnValue = EvConstraintAddWVB64(popHandle, constraintName, hardOrSoft)
        Else
            returnValue = EvConstraintAddWVB86(popHandle, constraintName, hardOrSoft)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnValue.ToString, False)
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns the count as a Double and logs it with ToString. No status code exists for this
    ''' call.
    ''' </summary>
    Public Shared Function EvConstraintGetRecalcsMetCount(p_Context As ProductContext, popHandle As Integer, constraintNum As Integer) As Double
        p_Context.DebugLog.WriteText("About to call " & MethodBase.GetCurrentMethod.Name & ".", False)
        Dim returnValue As Double
        If Environment.Is64BitProcess Then
            returnValue = EvConstraintGetRecalcsMetCount64(popHandle, constraintNum)
        Else
            returnValue = EvConstraintGetRecalcsMetCount86(popHandle, constraintNum)
        End If
        p_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & " returned: " & returnValue.ToString, False)
        Return returnValue
    End Function

End Class
