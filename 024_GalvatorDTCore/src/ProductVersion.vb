''' <summary>
''' Represents a version number.
''' </summary>
''' <remarks></remarks>

Public Class ProductVersion
  Implements IComparable(Of ProductVersion)

  ''' <summary>
  ''' Creates a ProductVersion object the specified values.
  ''' </summary>
  ''' <param name="p_Major">A major version number.</param>
  ''' <param name="p_Minor">A minor version number.</param>
  ''' <param name="p_Revision">A revision number.</param>
  ''' <param name="p_Build">A build number. Defaults to zero.</param>
  ''' <param name="p_Branch">A branch name. The main branch is the empty string.</param>

  Public Sub New(
      p_Major As Integer,
      p_Minor As Integer,
      p_Revision As Integer,
      Optional p_Build As Integer = 0,
      Optional p_Branch As String = "")

    ' Values are stored as given, with no range checks; ParseVersionStringLax limits parts to
    ' 9999, but this constructor does not.
    m_Major = p_Major
    m_Minor = p_Minor
    m_Revision = p_Revision
    m_Build = p_Build
    m_Branch = p_Branch
  End Sub

  ''' <summary>
  ''' Creates a ProductVersion object from a version string, resolving the version and branch.
  ''' </summary>
  ''' <param name="p_VersionString">A version string in the form Major.Minor.Revision[-Branch], for example 4.5.2-beta2.</param>
  ''' <param name="p_Build">A build number. Defaults to zero.</param>
  ''' <remarks>
  ''' Allows everything after the first '-' char to be the branch name.
  ''' </remarks>

  Public Sub New(p_VersionString As String, Optional p_Build As Integer = 0)

    ' "4.5.2-beta2" splits into "4", "5" and "2-beta2", so the branch is carried on a dotted part
    ' and must be split off before the numeric conversion.
    Dim parts() As String = p_VersionString.Split("."c)
    If parts.Count < 3 Then Throw New System.ArgumentException("VersionString")

    ' Move branch into m_Branch and remove it from parts before converting it to integers.

    For i As Integer = 0 To parts.Length - 1
      ' The scan runs from the first part forwards and stops at the first '-' it finds; the branch
      ' takes the rest of the string, dots included. For
      ' "4.5.2-beta2" the branch is "beta2" and part 2 becomes "2".
      Dim pos As Integer = parts(i).IndexOf("-")
      If pos > -1 Then
        ' With no '-' in the string, m_Branch is left as Nothing, whereas the numeric constructor
        ' defaults it to "".
        m_Branch = String.Join(".", parts, i, parts.Length - i).Substring(pos + 1)
        parts(i) = parts(i).Substring(0, pos)
        Exit For
      End If
    Next

    ' Load version values. The CTypes will fail if the version string is invalid.

    m_Major = CType(parts(0), Integer)
    m_Minor = CType(parts(1), Integer)
    m_Revision = CType(parts(2), Integer)
    m_Build = p_Build
  End Sub

  '=============================================================================================================================
  ' IComparable interface
  ''' <summary>
  ''' Compares versions ignoring branch name.
  ''' Returns -1 if this instance precedes <paramref name="other"/> in the sort order, 1 if this instance follows 
  ''' <paramref name="other"/> in the sort order, or 0 if the two versions are the same (such as if the
  ''' major, minor, revision and build numbers are the same).
  ''' </summary>
  ''' <param name="other">The ProductVersion to be compared with this instance.</param>

  Public Function CompareTo(other As ProductVersion) As Integer Implements IComparable(Of ProductVersion).CompareTo
    ' === Major
    If m_Major < other.m_Major Then
      Return -1
    ElseIf m_Major > other.m_Major Then
      Return 1
    End If

    ' === Same major, try minor.
    If m_Minor < other.m_Minor Then
      Return -1
    ElseIf m_Minor > other.m_Minor Then
      Return 1
    End If

    ' === Same major.minor, try revision.
    If m_Revision < other.m_Revision Then
      Return -1
    ElseIf m_Revision > other.m_Revision Then
      Return 1
    End If

    ' === Same major.minor.revision, so try build.
    If m_Build < other.m_Build Then
      Return -1
    ElseIf m_Build > other.m_Build Then
      Return 1
    End If

    ' All four numbers match here. Because Branch is never compared, "4.5.2-beta2" and "4.5.2"
    ' with equal builds give 0.
    Return 0
  End Function

  ''' <summary>
  ''' Evaluates whether the version of this instance precedes the version of value.
  ''' It compares versions ignoring branch name.
  ''' Returns True if this instance precedes <paramref name="y"/>, otherwise returns False.
  ''' </summary>
  ''' <param name="x">The ProductVersion to evaluate first.</param>
  ''' <param name="y">The ProductVersion to evalate second</param>

  Public Shared Operator <(x As ProductVersion, y As ProductVersion) As Boolean
    ' x and y must both be non-Nothing: x is called directly and CompareTo reads y's fields
    ' without a check.
    Return x.CompareTo(y) < 0
  End Operator

  ''' <summary>
  ''' Evaluates whether the version of this instance succeeds the version of value.
  ''' Compares versions ignoring branch name.
  ''' Returns True if this instance follows <paramref name="y"/> otherwise returns False.
  ''' </summary>
  ''' <param name="x">The ProductVersion to evaluate first.</param>
  ''' <param name="y">The ProductVersion to evalate second</param>
  Public Shared Operator >(x As ProductVersion, y As ProductVersion) As Boolean
    ' The same non-Nothing rule as the < operator applies here.
    Return x.CompareTo(y) > 0
  End Operator

  ' === Attributes

  Private m_Major As Integer
  Private m_Minor As Integer
  Private m_Revision As Integer
  Private m_Build As Integer
  Private m_Branch As String

  ' === Properties

  Public ReadOnly Property Major() As Integer
    Get
      Return m_Major
    End Get
  End Property

  Public ReadOnly Property Minor() As Integer
    Get
      Return m_Minor
    End Get
  End Property

  Public ReadOnly Property Revision() As Integer
    Get
      Return m_Revision
    End Get
  End Property

  Public ReadOnly Property Build() As Integer
    Get
      Return m_Build
    End Get
  End Property

  Public ReadOnly Property Branch() As String
    Get
      Return m_Branch
    End Get
  End Property

  ' === Indexed Properties

  ''' <summary>
  ''' The version string as the default member, so that Version(True) reads VersionString(True).
  ''' </summary>
  Default Public ReadOnly Property Item(p_IncludeBuildNumber As Boolean) As String
    Get
      Return VersionString(p_IncludeBuildNumber)
    End Get
  End Property

  ''' <summary>
  ''' The product version string, e.g. "4.6.3" or "4.6.3.12".
  ''' </summary>
  ''' <param name="p_IncludeBuildNumber">Indicates whether the version string contains the build number.</param>
  ''' <returns>The product version, e.g. "4.6.3" or "4.6.3.12".</returns>
  Public ReadOnly Property VersionString(Optional p_IncludeBuildNumber As Boolean = False) As String
    Get
      If Not p_IncludeBuildNumber Then
        Return m_Major & "." & m_Minor & "." & m_Revision
      Else
        Return m_Major & "." & m_Minor & "." & m_Revision & "." & m_Build
      End If
    End Get
  End Property

  ' ===========================================================================
  ' Shared functions.
  ' ===========================================================================

  ''' <summary>Compares version numbers, ignoring any "Beta" suffix.</summary>
  ''' <param name="p_VersionA">Version number A in version string format. E.g. "4.3.1", "4.3.1 Beta".</param>
  ''' <param name="p_VersionB">Version number B in version string format. E.g. "4.3.1", "4.3.1 Beta".</param>
  ''' <returns>An Integer indicating the result.
  ''' <list type="table">
  ''' <listheader><term>Value</term><description>Description</description></listheader>
  ''' <item><term>&lt; 0</term><description>p_VersionA precedes p_VersionB in the sort order</description></item>
  ''' <item><term>= 0</term><description>the two versions are equal</description></item>
  ''' <item><term>&gt; 0</term><description>p_VersionA follows p_VersionB in this collection's sort order.</description></item>
  ''' </list>
  ''' </returns>
  ''' <exception cref="ArgumentException">If either version A or version B is blank.</exception>
  ''' <exception cref="PalException">If either version A or version B is invalid.</exception>
  Public Shared Function CompareVersionStringsLax(p_VersionA As String, p_VersionB As String) As Integer
    ' Trivial vars.
    Dim l_VersionA_Major As Integer
    Dim l_VersionA_Minor As Integer
    Dim l_VersionA_Revision As Integer
    Dim l_VersionA_Build As Integer
    Dim l_VersionB_Major As Integer
    Dim l_VersionB_Minor As Integer
    Dim l_VersionB_Revision As Integer
    Dim l_VersionB_Build As Integer

    ' Preprocess version strings to handle specific cases

    p_VersionA = Trim(p_VersionA)
    ' Trim returns "" for Nothing, so a Nothing argument also throws here. Trimming first lets
    ' "4.3.1 Beta " be matched by the EndsWith test.
    If p_VersionA = "" Then Throw New System.ArgumentException("VersionA is empty")
    p_VersionB = Trim(p_VersionB)
    If p_VersionB = "" Then Throw New System.ArgumentException("VersionB is empty")

    If p_VersionA.EndsWith("Beta", StringComparison.InvariantCultureIgnoreCase) Then
      ' Remove Beta from Beta-qualified VersionA
      p_VersionA = StringUtil.RemoveTrailingString(p_VersionA, "Beta")
    End If
    If p_VersionB.EndsWith("Beta", StringComparison.InvariantCultureIgnoreCase) Then
      ' Remove Beta from Beta-qualified VersionB
      p_VersionB = StringUtil.RemoveTrailingString(p_VersionB, "Beta")
    End If

    ' Parse version numbers

    If Not ParseVersionStringLax(p_VersionA, l_VersionA_Major, l_VersionA_Minor, l_VersionA_Revision, l_VersionA_Build) Then
      Throw New PalException("'" & p_VersionA & "' is not a valid version string.")
    End If
    If Not ParseVersionStringLax(p_VersionB, l_VersionB_Major, l_VersionB_Minor, l_VersionB_Revision, l_VersionB_Build) Then
      Throw New PalException("'" & p_VersionB & "' is not a valid version string.")
    End If

    ' === Major
    If l_VersionA_Major < l_VersionB_Major Then
      Return -1
    ElseIf l_VersionA_Major > l_VersionB_Major Then
      Return 1
    End If

    ' === Same major, try minor.
    If l_VersionA_Minor < l_VersionB_Minor Then
      Return -1
    ElseIf l_VersionA_Minor > l_VersionB_Minor Then
      Return 1
    End If

    ' === Same major.minor, try revision.
    If l_VersionA_Revision < l_VersionB_Revision Then
      Return -1
    ElseIf l_VersionA_Revision > l_VersionB_Revision Then
      Return 1
    End If

    ' === Same major.minor.revision, so try build.
    If l_VersionA_Build < l_VersionB_Build Then
      Return -1
    ElseIf l_VersionA_Build > l_VersionB_Build Then
      Return 1
    End If

    ' === The two versions are equal.
    Return 0
  End Function

  ''' <summary>Parses a version number string into a Major version, Minor version, Revision and Build number, with minimal checking for validity.
  ''' Allows for version strings with missing revision and build values, but disallows erroneous strings in the major and minor sections.</summary>
  ''' <param name="p_Text">Version string to parse in the format 'MAJOR "." MINOR ("." REVISION ("." BUILD)?)?'. 
  ''' E.g. "4.3.1.2", "4.3", "4.3.1". Version numbers 10000 or greater cause a failure.</param>
  ''' <param name="p_Major">Variable receiving the major version number.</param>
  ''' <param name="p_Minor">Variable receiving the minor version number.</param>
  ''' <param name="p_Revision">Variable receiving the revision number.</param>
  ''' <param name="p_Build">Variable receiving the build number.</param>
  ''' <returns>True iff the string was parsed successfully.</returns>
  Public Shared Function ParseVersionStringLax(
      p_Text As String,
      ByRef p_Major As Integer,
      ByRef p_Minor As Integer,
      ByRef p_Revision As Integer,
      ByRef p_Build As Integer) As Boolean

    Dim l_Number As String = ""

    ' Any runtime error, for example from CType, jumps to ParseFailure. From there the function
    ' returns False, and the outputs keep whatever values were already assigned.
    On Error GoTo ParseFailure

    ' Initialise output variables.
    p_Text = StringUtil.RemoveTrailingString(p_Text, "Beta")
    ' The outputs are reset first, so a False result from the major checks leaves all four at 0
    ' rather than the caller's previous values.
    p_Major = 0
    p_Minor = 0
    p_Revision = 0
    p_Build = 0

    ' Try to read Major
    If p_Text = "" Then Exit Function
    l_Number = StringUtil.GetNextSubString(p_Text, ".")
    If l_Number = "" Then Exit Function
    If Not StringUtil.IsInteger(l_Number, 1, 9999) Then Exit Function
    p_Major = CType(l_Number, Integer)

    ' == From here on, errors return partially parsed values.

    ' Try to read Minor
    l_Number = StringUtil.GetNextSubString(p_Text, ".")
    If l_Number = "" Then
      ' A missing part ends parsing successfully, so "4.3" gives 4, 3, 0, 0.
      Return True
    ElseIf Not StringUtil.IsInteger(l_Number, 0, 9999) Then
      ' This False result still leaves p_Major set, so "4.x" returns False with p_Major = 4.
      Return False
    End If
    p_Minor = CType(l_Number, Integer)

    ' Try to read Revision
    l_Number = StringUtil.GetNextSubString(p_Text, ".")
    If l_Number = "" Then
      Return True
    ElseIf Not StringUtil.IsInteger(l_Number, 0, 9999) Then
      Return False
    End If
    p_Revision = CType(l_Number, Integer)

    ' Try to read Build
    l_Number = StringUtil.GetNextSubString(p_Text, ".")
    If l_Number = "" Then
      Return True
    ElseIf Not StringUtil.IsInteger(l_Number, 0, 9999) Then
      Return False
    End If
    p_Build = CType(l_Number, Integer)

    ' == All values parsed.

    Return True

' Falling into this label at the end returns the Boolean default, False.
ParseFailure:
  End Function

End Class
