' Parses an activation ID string into product, edition, license model, major version, serial
' number and license system, and rejects malformed input. Create wraps the private constructor.
' The constructor normalizes the string, then takes one of two paths. A Cryptlex-format ID has
' only its subscription prefix read. A client-based ID is split into four dash-separated pieces,
' and its first piece goes to one of two prefix decoders chosen by the piece's length. The
' decoders write straight into the instance fields, so the virtual-machine flag, computed after
' them, sees the decoded product; read-only properties expose the results and the renewal helper
' rebuilds the ID with a new fourth piece.
Imports Galvator.DT.Core.StringUtil

''' <summary>
''' Instances are built only through Create, and the fields are assigned only during construction,
''' so a returned object never changes afterwards.
''' </summary>
Friend Class ParsedActivationID

    ''' <summary>
    ''' The trimmed, upper-cased activation ID; both the piece splitting and the renewal helper work
    ''' on this normalized form rather than on the caller's text.
    ''' </summary>
    Private m_DefinitionString As String

    ''' <summary>
    ''' Holds -1 instead of a named product when the ID names none: Cryptlex IDs, the "D" letter in
    ''' three-character prefixes, and several two-character codes.
    ''' </summary>
    Private m_Product As Core.Product

    ''' <summary>
    ''' Likewise -1 for Cryptlex IDs and for edition letter "X".
    ''' </summary>
    Private m_Edition As Core.ProductEdition

    ''' <summary>
    ''' For Cryptlex IDs only the DTSS and DTSN prefixes assign this; any other Cryptlex ID leaves
    ''' it at its default value.
    ''' </summary>
    Private m_LicenseModel As LicenseModel

    ''' <summary>
    ''' Stays 0 for Cryptlex IDs; 5 for two-character prefixes; 8 or the serial's millions value for
    ''' three-character prefixes.
    ''' </summary>
    Private m_MajorVersion As Integer

    ''' <summary>
    ''' The second dash-separated piece as it stands after normalization, including TRIAL or BETA;
    ''' not assigned on the Cryptlex path.
    ''' </summary>
    Private m_SerialNumber As String

    ''' <summary>
    ''' True only when the decoded product is ProjectBrowser and the third piece ends in "NV".
    ''' </summary>
    Private m_VirtualMachinesNotAllowed As Boolean

    ''' <summary>
    ''' Cryptlex or ClientBased, assigned on each successful constructor path.
    ''' </summary>
    Private m_LicenseSystem As Core.LicenseSystem

    ''' <summary>
    ''' Returns Nothing instead of throwing for any input the constructor rejects, after logging the
    ''' exception message, so callers must test the result for Nothing. For example, a blank string
    ''' or one with an embedded space both yield Nothing.
    ''' </summary>
    Public Shared Function Create(p_DefinitionString As String) As ParsedActivationID

        Try
            Return New ParsedActivationID(p_DefinitionString)
        Catch ex As Exception
            ' Catches every exception type, so a failure inside the decoders or the helper calls
            ' also ends up logged here rather than reaching the caller.
            Globals.g_DebugLog.WriteText("Bad Activation ID: " & ex.Message, False)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Checks run in a fixed order: blank test, normalization, space test, Cryptlex detection, then
    ''' client-based piece parsing; each failure throws ArgumentException for Create to catch.
    ''' </summary>
    Private Sub New(p_DefinitionString As String)

        ' Whitespace-only input counts as blank, so it fails here rather than at the space check.
        If String.IsNullOrWhiteSpace(p_DefinitionString) Then
            Throw New ArgumentException("ActivationID is blank.")
        End If

        ' Trimming first means only interior spaces reach the check below; upper-casing lets the
        ' prefix tables and the DTSS/DTSN tests match lower-case input.
        m_DefinitionString = p_DefinitionString.Trim().ToUpperInvariant()

        If m_DefinitionString.Contains(" ") Then
            Throw New ArgumentException("ActivationID contains space")
        End If

        ' The Cryptlex test runs on the normalized string and takes priority, so a string it
        ' accepts is never parsed as client-based.
        If CryptlexLicenseUtilities.CheckActivationIdFormat(m_DefinitionString) Then
            ' This is a Cryptlex ID
            m_LicenseSystem = Core.LicenseSystem.Cryptlex
            ' Cryptlex IDs carry no product or edition here, so both get the -1 marker; serial
            ' number and major version are left unset on this path.
            m_Product = -1
            m_Edition = -1
            ' The two prefix tests are independent; a string starting with neither leaves the
            ' license model untouched.
            If m_DefinitionString.StartsWith("DTSS") Then
                m_LicenseModel = LicenseModel.StandaloneSubscription
            End If
            If m_DefinitionString.StartsWith("DTSN") Then
                m_LicenseModel = LicenseModel.NetworkSubscription
            End If
            ' Returning early skips the client-based parsing and the virtual-machine check, so the
            ' flag stays False for Cryptlex IDs.
            Return

        End If


        ' At this point the definition string is a supposed to be a ClientBased one

        Dim pieces As String() = m_DefinitionString.Split("-"c)

        ' A client-based ID must split into exactly four pieces; fewer pieces also fail here, and
        ' an extra dash inside any piece changes the count.
        If pieces.Count <> 4 Then

            Throw New ArgumentException("ActivationID contains more than four pieces.")

        End If

        ' Pieces in order: product prefix, serial number, a model piece whose "NV" ending is
        ' checked later, and a renewal piece that only the renewal helper replaces.
        Dim productPiece = pieces(0)
        Dim serialNumberPiece = pieces(1)
        Dim modelPiece = pieces(2)
        Dim renewalPiece = pieces(3)

        ' Holds the numeric serial value, or 0 for TRIAL and BETA; the version checks in the
        ' Select below read it.
        Dim serialNumberLeadingDigit As Integer

        m_SerialNumber = serialNumberPiece

        ' TRIAL and BETA skip the numeric check and take the value 0, which waives the version-5
        ' range test and selects major version 8 for three-character prefixes. A numeric serial of
        ' 0 behaves the same way.
        If UCase(serialNumberPiece) = "TRIAL" Or UCase(serialNumberPiece) = "BETA" Then
            serialNumberLeadingDigit = 0
        Else
            ' Other serials must pass IsInteger with bounds 0 and 59999999, which caps a derived
            ' major version at 59 (59999999 \ 1000000).
            If IsInteger(serialNumberPiece, 0, 59999999) Then
                serialNumberLeadingDigit = CInt(serialNumberPiece)
            Else
                Throw New ArgumentException("Invalid Serial Number")
            End If
        End If

        ' The prefix length picks the scheme: two characters use the version-5 code table, three
        ' use the letter-per-field decoder.
        Select Case productPiece.Length

            Case 2
                If Not Decode5XCodePrefix(productPiece) Then
                    Throw New ArgumentException("Invalid v5 Product Section")
                End If
                ' A nonzero serial with a two-character prefix must lie in 5000000 to 5999999; for
                ' example 5123456 passes while 6123456 throws.
                If (serialNumberLeadingDigit <> 0) AndAlso ((serialNumberLeadingDigit < 5000000) Or (serialNumberLeadingDigit > 5999999)) Then
                    Throw New ArgumentException("ProductID SerialNumber Mismatch")
                End If
                ' The version is fixed by the prefix scheme here, not read from the serial.
                m_MajorVersion = 5

            Case 3
                If Not Decode6XOrAboveCodePrefix(productPiece) Then
                    Throw New ArgumentException("Invalid v6+ Product Section")
                End If
                ' A serial value of 0 cannot supply a version, so major version 8 is assumed.
                If serialNumberLeadingDigit = 0 Then
                    m_MajorVersion = 8
                Else
                    ' Integer division keeps the millions: serial 6123456 gives 6 and 12345678
                    ' gives 12. Results below 6, such as 4999999 giving 4, are rejected.
                    m_MajorVersion = serialNumberLeadingDigit \ 1000000
                    If m_MajorVersion < 6 Then
                        Throw New ArgumentException("Invalid Serial Number Leading Digit")
                    End If
                End If

            ' Any other length throws, including an empty first piece such as in "-1-2-3".
            Case Else
                Throw New ArgumentException("Invalid Product Section")
        End Select

        ' Now try to work out if this is a VM License

        m_VirtualMachinesNotAllowed = (m_Product = Core.Product.ProjectBrowser) And modelPiece.EndsWith("NV")


        ' Reached only after the prefix decoded and the serial matched; the virtual-machine flag
        ' just above reads m_Product as set by the decoder, so it has to stay after the Select.
        m_LicenseSystem = Core.LicenseSystem.ClientBased

    End Sub


    ''' <summary>
    ''' Reads the three characters as independent fields: the first letter gives the product, the
    ''' second the edition, the third the license model. For example "SPA" gives StatTools,
    ''' Professional and Standalone. An unrecognized letter returns False, possibly after earlier
    ''' fields were already written; the constructor then throws, so the partly filled instance is
    ''' never returned.
    ''' </summary>
    Private Function Decode6XOrAboveCodePrefix(p_Definition As String) As Boolean

        ' Guards direct calls; the constructor only calls this for three-character pieces.
        If Len(p_Definition) <> 3 Then
            Return False
        End If

        Select Case Mid(p_Definition, 1, 1)

            ' "D" names no single product and stores the -1 marker, which also keeps the
            ' virtual-machine flag False.
            Case "D"
                m_Product = -1
            Case "R"
                m_Product = Core.Product.DtasRuntime
            Case "E"
                m_Product = Core.Product.EvidentialLibrary
            Case "N"
                m_Product = Core.Product.Navigator
            Case "P"
                m_Product = Core.Product.Decision
            Case "S"
                m_Product = Core.Product.StatTools
            Case "C"
                m_Product = Core.Product.ProjectBrowser
            Case "B"
                m_Product = Core.Product.Boast
            Case Else
                Return False

        End Select

        ' Second letter: the edition, with "X" storing the -1 marker.
        Select Case Mid(p_Definition, 2, 1)

            Case "N"
                m_Edition = Core.ProductEdition.Normal
            Case "P"
                m_Edition = Core.ProductEdition.Professional
            Case "S"
                m_Edition = Core.ProductEdition.Student
            Case "X"
                m_Edition = -1
            Case "E"
                m_Edition = Core.ProductEdition.Enterprise
            Case "B"
                m_Edition = Core.ProductEdition.Basic
            Case "T"
                m_Edition = Core.ProductEdition.Firm
            Case Else
                Return False

        End Select

        ' Third letter: the license model, which also decides the server and client properties
        ' below.
        Select Case Mid(p_Definition, 3, 1)

            Case "A"
                m_LicenseModel = LicenseModel.Standalone
            ' "B" and "C" are accepted but both map to Unknown, which the client property counts
            ' as a client license.
            Case "B"
                m_LicenseModel = LicenseModel.Unknown
            Case "C"
                m_LicenseModel = LicenseModel.Unknown
            Case "D"
                m_LicenseModel = LicenseModel.Course
            Case "E"
                m_LicenseModel = LicenseModel.Student
            Case "F"
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "G"
                m_LicenseModel = LicenseModel.ServerEnterprise
            ' "S" and "Q" give the same subscription models that DTSS and DTSN set for Cryptlex
            ' IDs.
            Case "S"
                m_LicenseModel = LicenseModel.StandaloneSubscription
            Case "Q"
                m_LicenseModel = LicenseModel.NetworkSubscription
            Case Else
                Return False

        End Select

        ' Reached only when all three letters matched.
        Return True

    End Function


    ''' <summary>
    ''' Looks each two-character code up in a fixed table that sets product, edition and license
    ''' model together. For example "1B" gives StatTools, Professional, Standalone. Unlisted codes
    ''' such as "0C", "0D" and "36" through "39" return False. The table has no ProjectBrowser
    ''' entry, so version-5 IDs never get the virtual-machine restriction.
    ''' </summary>
    Private Function Decode5XCodePrefix(p_Definition As String) As Boolean

        If Len(p_Definition) <> 2 Then
            Return False
        End If

        Select Case p_Definition

            ' Some combinations appear under two codes; "01" and "3A" both give DtasRuntime,
            ' Normal, Standalone, so either decodes the same way.
            Case "01"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "02"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "03"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Student
                m_LicenseModel = LicenseModel.Standalone
            Case "04"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "05"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "06"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "07"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "08"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "09"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "0A"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Student
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "0B"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Student
                m_LicenseModel = LicenseModel.ServerEnterprise
            ' Codes "0E" to "15" and "45" to "4C" store -1 as the product, alongside a named
            ' edition and model.
            Case "0E"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "0F"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "10"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "11"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "12"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "13"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "14"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "15"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "16"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "17"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "18"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "19"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "1A"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "1B"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "1C"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "1D"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "1E"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "1F"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "20"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "21"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "22"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "23"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "24"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "25"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "26"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "27"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "28"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "29"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "2A"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "2B"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "2C"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "2D"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "2E"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "2F"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "30"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "31"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "32"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "33"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "34"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "35"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "3A"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "3B"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "3C"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "3D"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "3E"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "3F"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "40"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "41"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "42"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Student
                m_LicenseModel = LicenseModel.Standalone
            Case "43"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Student
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "44"
                m_Product = Core.Product.DtasRuntime
                m_Edition = Core.ProductEdition.Student
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "45"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "46"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "47"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "48"
                m_Product = -1
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "49"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "4A"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "4B"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "4C"
                m_Product = -1
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "4D"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "4E"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "4F"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "50"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "51"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "52"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "53"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "54"
                m_Product = Core.Product.EvidentialLibrary
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "55"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "56"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "57"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "58"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "59"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "5A"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "5B"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "5C"
                m_Product = Core.Product.Decision
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "5D"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "5E"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "5F"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "60"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "61"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "62"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "63"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "64"
                m_Product = Core.Product.StatTools
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "65"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Standalone
            Case "66"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.Student
            Case "67"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "68"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Normal
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case "69"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Standalone
            Case "6A"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.Student
            Case "6B"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerConcurrent
            Case "6C"
                m_Product = Core.Product.Navigator
                m_Edition = Core.ProductEdition.Professional
                m_LicenseModel = LicenseModel.ServerEnterprise
            Case Else
                Return False
        End Select


        ' Reached only for a listed code, after all three fields were set.
        Return True

    End Function


    ''' <summary>
    ''' Returns the normalized form, which can differ from the caller's input in letter case and
    ''' surrounding whitespace.
    ''' </summary>
    Public ReadOnly Property DefinitionString As String
        Get
            Return m_DefinitionString
        End Get
    End Property


    ''' <summary>
    ''' Can be -1 when the ID names no product, which happens on the Cryptlex path and for some
    ''' client-based prefixes.
    ''' </summary>
    Public ReadOnly Property Product As Core.Product
        Get
            Return m_Product
        End Get
    End Property

    ''' <summary>
    ''' Can be -1 for Cryptlex IDs and for edition letter "X".
    ''' </summary>
    Public ReadOnly Property Edition As Core.ProductEdition
        Get
            Return m_Edition
        End Get
    End Property

    Public ReadOnly Property LicenseModel As LicenseModel
        Get
            Return m_LicenseModel
        End Get
    End Property

    ''' <summary>
    ''' 0 for Cryptlex IDs, since that path never assigns it.
    ''' </summary>
    Public ReadOnly Property MajorVersion As Integer
        Get
            Return m_MajorVersion
        End Get
    End Property

    ''' <summary>
    ''' Unset for Cryptlex IDs; for client-based IDs this can be the text TRIAL or BETA rather than
    ''' a number.
    ''' </summary>
    Public ReadOnly Property SerialNumber As String
        Get
            Return m_SerialNumber
        End Get
    End Property

    Public ReadOnly Property VirtualMachinesNotAllowed As Boolean
        Get
            Return m_VirtualMachinesNotAllowed
        End Get
    End Property

    ''' <summary>
    ''' True only for ServerConcurrent, ServerEnterprise and NetworkSubscription.
    ''' </summary>
    Public ReadOnly Property IsAppropriateForServer() As Boolean
        Get
            Return m_LicenseModel = LicenseModel.ServerConcurrent Or m_LicenseModel = LicenseModel.ServerEnterprise Or m_LicenseModel = LicenseModel.NetworkSubscription
        End Get
    End Property

    ''' <summary>
    ''' The exact complement of the server test, so Standalone, Student, Course,
    ''' StandaloneSubscription and Unknown all count as client licenses.
    ''' </summary>
    Public ReadOnly Property IsAppropriateForClient() As Boolean
        Get
            Return Not IsAppropriateForServer
        End Get
    End Property

    ''' <summary>
    ''' Cryptlex or ClientBased, depending on which constructor path succeeded.
    ''' </summary>
    Public ReadOnly Property LicenseSystem As Core.LicenseSystem
        Get
            Return m_LicenseSystem
        End Get
    End Property

    ''' <summary>
    ''' Splits the stored normalized ID, replaces the fourth piece and joins the pieces again with
    ''' dashes; the instance itself is not changed. Example: "SPA-6123456-XNV-AB12" with "CD34"
    ''' gives "SPA-6123456-XNV-CD34". The renewal code goes in as given, with no trimming,
    ''' upper-casing or validation.
    ''' </summary>
    Public Function GetUpdatedActivationIDFromRenewalCode(p_RenewalCode As String) As String

        Dim pieces As String() = m_DefinitionString.Split("-"c)

        ' Needs at least four pieces; the constructor guarantees exactly four for client-based
        ' IDs, so this index is in range for them.
        pieces(3) = p_RenewalCode

        Return String.Join("-", pieces)

    End Function

End Class
