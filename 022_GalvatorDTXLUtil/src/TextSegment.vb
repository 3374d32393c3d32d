''' <summary>
''' A span of text given as a start index and a length, with equality, hashing and a containment
''' test, plus helpers that extract the span from a string or replace it. Finish is the exclusive
''' end, Start plus Length.
''' </summary>
Public Structure TextSegment
   Implements IEquatable(Of TextSegment)

   Public Property Start As Integer
   Public Property Length As Integer

   Public Sub New(ByVal p_Start As Integer, ByVal p_Length As Integer)

      Start = p_Start
      Length = p_Length

   End Sub

   Public Overloads Function Equals(ByVal other As TextSegment) As Boolean Implements IEquatable(Of TextSegment).Equals

      Return ((Start = other.Start) AndAlso (Length = other.Length))

   End Function

   Public Overrides Function GetHashCode() As Integer

      ' Segments that are equal always hash the same, but XOR also gives swapped pairs such as
      ' (2,5) and (5,2) the same hash.
      Return Start.GetHashCode() Xor Length.GetHashCode()

   End Function

   Public Shared Operator =(ByVal A As TextSegment, ByVal B As TextSegment) As Boolean

      Return A.Equals(B)

   End Operator

   Public Shared Operator <>(ByVal A As TextSegment, ByVal B As TextSegment) As Boolean

      Return Not (A = B)

   End Operator

   Public ReadOnly Property IsEmpty() As Boolean
      Get
         ' Only the segment (0,0) counts as empty; a zero-length segment at another start does
         ' not.
         Return ((Start = 0) And (Length = 0))
      End Get
   End Property

   Public ReadOnly Property Finish() As Integer
      Get
         Return Start + Length
      End Get
   End Property

   ''' <summary>
   ''' Containment is strict at both ends: (2,10) encompasses (3,5), but not (2,5) or (5,7), which
   ''' ends at 12 like it does.
   ''' </summary>
   Public Function Encompasses(ByVal p_OtherSegment As TextSegment) As Boolean

      If p_OtherSegment.Start <= Start Then
         Return False
      End If

      If p_OtherSegment.Finish >= Finish Then
         Return False
      End If

      Return True

   End Function

   Public Function TextSubstring(ByVal p_Text As String) As String

      Return p_Text.Substring(Start, Length)

   End Function

   Public Function ReplaceText(ByVal p_SourceText As String, ByVal p_ReplacementText As String) As String

      Dim ReplacementStart As Integer
      Dim NewText As String

      'if there is a leading @ sign, we want to remove it for the replacement so that we only have a single @
      ReplacementStart = Start
      ' Example: with "=@X" and a segment starting at 2 with length 1, the @ at index 1 is dropped
      ' too, giving "=" followed by the replacement.
      If ReplacementStart > 0 AndAlso p_SourceText.Chars(ReplacementStart - 1) = "@"c Then
         ReplacementStart -= 1
      End If

      NewText = p_SourceText.Substring(0, ReplacementStart) & p_ReplacementText & p_SourceText.Substring(Start + Length)
      Return NewText

   End Function

   Public Overrides Function ToString() As String
	Return "Start = " & CStr(Start) & "  Length = " & CStr(Length)
   End Function

End Structure
