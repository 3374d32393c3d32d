''' <summary>
''' Encapsulates a easy-to-use debug log file.
''' </summary>
Public Class DebugLog

    Private Const TRIGGER_FILE_NAME As String = "GalvatorLoggingDetail.txt"
    Private Const DIVIDER_SIZE As Integer = 60
    Private Const MAXIMUM_INDENT_LEVEL As Integer = 20

    Private m_LogFilePath As String
    Private m_TriggerFilePath As String
    Private m_Enabled As Boolean
    Private m_IndentLevel As Integer
    Private m_WriteToLogFile As Boolean


    ''' <summary>
    ''' Creates a new instance of the DebugLog class.
    ''' </summary>
    ''' <param name="p_LogFileName">
    ''' The name of the log file.
    ''' </param>
    ''' <param name="p_Enabled">
    ''' Determines how the logging is enabled.
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New(p_LogFileName As String, p_Enabled As LogEnabledState)

        ' The log file always lives in the temp folder; AddTrailingString supplies the
        ' backslash only when the temp path lacks one.
        m_LogFilePath = StringUtil.AddTrailingString(System.IO.Path.GetTempPath(), "\") & _
                        p_LogFileName

        ' A value not listed here leaves both flags False, as Disabled does.
        Select Case p_Enabled
            Case LogEnabledState.Disabled
                ' m_WriteToLogFile keeps its default of False, and m_TriggerFilePath stays
                ' Nothing outside the trigger-file mode.
                m_Enabled = False

            Case LogEnabledState.Enabled
                m_Enabled = True
                m_WriteToLogFile = True

            Case LogEnabledState.EnabledBasedOnTriggerFile
                m_TriggerFilePath = System.IO.Path.GetTempPath() & _
                                    TRIGGER_FILE_NAME
                ' The trigger file is checked once here; creating or deleting it later does
                ' not change this instance.
                m_WriteToLogFile = System.IO.File.Exists(m_TriggerFilePath)
                ' With a debugger attached but no trigger file, the instance counts as enabled
                ' while WriteToLog still skips the file, since that depends on
                ' m_WriteToLogFile alone.
                m_Enabled = (m_WriteToLogFile OrElse _
                             Debugger.IsAttached)
        End Select

        If (m_Enabled = True) Then

            'Delete the old log first.
            Try

                ' Deleting first gives every run a fresh file, because later writes only
                ' append.
                If (m_WriteToLogFile = True) AndAlso _
                   (IO.File.Exists(m_LogFilePath) = True) Then
                    IO.File.Delete(m_LogFilePath)
                End If

            Catch
                ' A failed delete, such as on a file held open elsewhere, turns the instance
                ' off, so WriteText, WriteFramedText and WriteDivider write nothing
                ' afterwards.
                m_Enabled = False
            End Try

            ' Headers go first so the column line heads the file; WriteHeaders calls
            ' WriteToLog directly, which checks only m_WriteToLogFile.
            WriteHeaders()
            ' The opening frame names the log, with no timestamp and no blank lines around it.
            Me.WriteFramedText(p_LogFileName, True, False, False)

        End If

    End Sub

    ''' <summary>
    ''' Determines whether the 'trigger file' exists.
    ''' </summary>
    ''' <remarks>
    ''' When the trigger file is present in the temp folder then logging is
    ''' switched on automatically and saves to a log in the temp folder.
    ''' </remarks>
    Public Shared ReadOnly Property TriggerFileExists As Boolean
        Get
            ' Evaluated on every call, unlike an instance, which looks for the trigger file
            ' only in its constructor.
            Return IO.File.Exists(System.IO.Path.GetTempPath() & _
                                  TRIGGER_FILE_NAME)
        End Get
    End Property

    ''' <summary>
    ''' Indicates the file path of the trigger file.
    ''' </summary>
    Public ReadOnly Property TriggerFilePath As String
        Get
            ' Nothing unless the instance was created with EnabledBasedOnTriggerFile.
            Return m_TriggerFilePath
        End Get
    End Property

    ''' <summary>
    ''' Indicates the file path of the log file.
    ''' </summary>
    ''' <remarks>
    ''' When the trigger file is present in the temp folder then logging is
    ''' switched on automatically and saves to a log in the temp folder.
    ''' </remarks>
    Public ReadOnly Property LogFilePath As String
        Get
            Return m_LogFilePath
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the log is enabled.
    ''' </summary>
    ''' <remarks>
    ''' When enabled it may write to a debugger and/or file.
    ''' </remarks>
    Public ReadOnly Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
    End Property

    ''' <summary>
    ''' When enabled, determines whether the log will write to a file.
    ''' </summary>
    ''' <remarks>
    ''' When the trigger file is present in the temp folder then logging is
    ''' switched on automatically and saves to a log in the temp folder.
    ''' The log will always write to the debugger when one is attached,
    ''' regardless of the presence of the trigger file or the value of
    ''' the 'p_Enabled' parameter.
    ''' </remarks>
    Public ReadOnly Property WriteToLogFile As Boolean
        Get
            Return m_WriteToLogFile
        End Get
    End Property


    ''' <summary>
    ''' Provides the current level of indentation applied to the written text.
    ''' </summary>
    Public Property IndentLevel As Integer
        Get
            Return m_IndentLevel
        End Get
        Set(p_Value As Integer)

            ' Out-of-range values are clamped, not rejected: -2 becomes 0 and 25 becomes 20.
            If (p_Value < 0) Then
                p_Value = 0
            End If

            If (p_Value > MAXIMUM_INDENT_LEVEL) Then
                p_Value = MAXIMUM_INDENT_LEVEL
            End If

            m_IndentLevel = p_Value
        End Set
    End Property


    ''' <summary>
    ''' Increases the indent-level by one.
    ''' </summary>
    Public Sub IndentAdd()
        ' Clamping keeps extra IndentAdd calls from growing the indent past 60 spaces (20
        ' levels of 3).
        m_IndentLevel += 1

        If (m_IndentLevel > MAXIMUM_INDENT_LEVEL) Then
            m_IndentLevel = MAXIMUM_INDENT_LEVEL
        End If

    End Sub
    ''' <summary>
    ''' Decreases the indent-level by one.
    ''' </summary>
    Public Sub IndentSubtract()
        ' Clamping at zero means an unmatched WriteCloseIndent cannot produce a negative count
        ' for New String in WriteText.
        m_IndentLevel -= 1

        If (m_IndentLevel < 0) Then
            m_IndentLevel = 0
        End If

    End Sub


    ''' <summary>
    ''' Writes a text to the debug-log.
    ''' </summary>
    ''' <param name="p_Text">
    '''  The text to write.
    ''' </param>
    ''' <param name="p_IncrementIndentAfterThisLine">
    ''' Indicates whether the indentation will increase after writing the
    ''' text.
    ''' </param>
    Public Sub WriteText(p_Text As String, _
                         Optional p_IncrementIndentAfterThisLine As Boolean = False)

        Dim logText As String = ""

        ' Nothing is logged as the marker "<NULL>" rather than failing in the ToString call
        ' below.
        If (p_Text Is Nothing) Then
            p_Text = "<NULL>"
        End If

        If (m_Enabled = True) Then

            logText = PrefixInformation()
            ' Three spaces per level, so level 4 adds 12 spaces.
            logText &= New String(" "c, (m_IndentLevel * 3))
            logText &= p_Text.ToString()
            logText &= SuffixInformation()

            'Write
            WriteToLog(logText)

        End If

        ' The indent changes even when the log is disabled, so IndentAdd and WriteCloseIndent
        ' pairs stay balanced whatever the enabled state.
        If (p_IncrementIndentAfterThisLine) Then
            IndentAdd()
        End If

    End Sub

    ''' <summary>
    ''' Provides the ending part of the log line.
    ''' </summary>
    ''' <remarks>
    ''' The text returned contains the name of the current class and the name
    ''' of the current method.
    ''' </remarks>
    Public Function SuffixInformation() As String

        Dim className As String
        Dim methodName As String

        Try

            ' Frame 0 is this method and frame 1 the DebugLog method that called it, so frame
            ' 2 is the code that called WriteText or a framing method. A missing frame or a
            ' method without a ReflectedType fails inside the Try and yields "{Unknown}".
            Dim callingMethod As System.Reflection.MethodBase = _
                New Diagnostics.StackTrace().GetFrame(2).GetMethod()
            className = callingMethod.ReflectedType.FullName
            methodName = callingMethod.Name

        Catch
            className = "{Unknown}"
            methodName = "{Unknown}"
        End Try

        ' The leading space and tabs line the class and method up under the Class and Method
        ' headers.
        Return String.Format(" {0}{1}", vbTab & className, vbTab & methodName)

    End Function

    ''' <summary>
    ''' Provides the starting part of the log line.
    ''' </summary>
    ''' <remarks>
    ''' The text returned contains the current process-ID, thread-ID,
    ''' timestamp.
    ''' </remarks>
    Public Function PrefixInformation() As String

        ' Process and thread ids are right-aligned in six characters and the timestamp shows
        ' seconds with five decimals, matching the first three header columns.
        Return String.Format("{0,6}" & vbTab & "{1,6}" & vbTab & "{2:0.00000}" & vbTab,
                             DebugUtil.GetCurrentProcessId(),
                             DebugUtil.GetCurrentThreadId(),
                             DebugUtil.QueryPerformanceCounterTimeInSeconds())

    End Function

    ''' <summary>
    ''' Writes the details of the specified enumerable object.
    ''' </summary>
    ''' <param name="p_Enumerable">
    ''' The enumerable object.
    ''' </param>
    ''' <param name="p_NameOfEnumerable">
    ''' The name given to this enumerable object.
    ''' </param>
    ''' <param name="p_MaxToWrite">
    ''' States the upper limit to the number of items to write in the log.
    ''' This avoids an endless list.
    ''' </param>
    ''' <remarks>
    ''' Calling this method increases the indent-level by one and decreases
    ''' it back before returning.
    ''' </remarks>
    Public Sub WriteEnumerable(p_Enumerable As System.Collections.IEnumerable,
                               p_NameOfEnumerable As String,
                               p_MaxToWrite As Integer)

        Dim count As Integer
        Dim item As Object

        ' The True argument opens an indent that WriteCloseIndent at the end closes again,
        ' also for a Nothing or empty enumerable.
        Me.WriteText("Enumerating " & p_NameOfEnumerable, True)

        If (p_Enumerable Is Nothing) Then
            Me.WriteText(p_NameOfEnumerable & " is Nothing.")
        Else

            For Each item In p_Enumerable
                Me.WriteText(If(item Is Nothing, Nothing, item.ToString()))
                count += 1

                ' The limit is tested after each write, so up to p_MaxToWrite items
                ' appear; with 3, three lines are written.
                If (count >= p_MaxToWrite) Then
                    Exit For
                End If

            Next

            ' count stays 0 only when no item was enumerated.
            If (count = 0) Then
                Me.WriteText(p_NameOfEnumerable & " is empty.")
            End If

        End If

        Me.WriteCloseIndent()

    End Sub

    ''' <summary>
    ''' Writes a settings of a 'close-block' and decrements the indentation
    ''' level by one. 
    ''' </summary>
    Public Sub WriteCloseIndent()

        ' Subtracting before writing places the "<---" marker at the level of the line that
        ' opened the block.
        IndentSubtract()
        WriteText("<---")
    End Sub


    ''' <summary>
    ''' Writes the line that displays the meaning of specific portions of the
    ''' log to a file.
    ''' </summary>
    Public Sub WriteHeaders()
        WriteToLog("ProcessId" & vbTab & _
                   " ThreadId" & vbTab & _
                   " Timestamp" & vbTab & _
                   " Text" & vbTab & _
                   " Class" & vbTab & _
                   " Method")
    End Sub

    ''' <summary>
    ''' Writes a multi-line frame to 'Output'.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to appear in the middle of the frame.
    ''' </param>
    ''' <param name="p_IncludeTimeStamp">
    ''' Determiens whether the frame includes the current date and time.
    ''' </param>
    ''' <param name="p_AddBlankLineBeforeBox">
    ''' Determines whether a blank line is added before the 'frame' is
    ''' created.
    ''' </param>
    ''' <param name="p_AddBlankLineAfterBox">
    ''' Determines whether a blank line is added after the 'frame' is
    ''' created.
    ''' </param>
    Public Sub WriteFramedText(p_Text As String,
                               Optional p_IncludeTimeStamp As Boolean = True,
                               Optional p_AddBlankLineBeforeBox As Boolean = True,
                               Optional p_AddBlankLineAfterBox As Boolean = False)

        Dim logText As String

        logText = ""

        'One blank if we need
        If (m_Enabled = True) Then

            If (p_AddBlankLineBeforeBox = True) Then
                logText += PrefixInformation() & SuffixInformation() & vbCrLf
            End If

            ' Each frame line carries its own prefix and suffix so the block keeps the
            ' tab-separated columns of every other line.
            logText += PrefixInformation() & _
                       New String("*"c, DIVIDER_SIZE) & _
                       SuffixInformation() & vbCrLf
            logText += PrefixInformation() & _
                       "** " & _
                       SuffixInformation() & vbCrLf
            logText += PrefixInformation() & _
                       "** " & _
                       p_Text & _
                       SuffixInformation() & vbCrLf

            ' The timestamp line shows the short date in the current culture, the 24-hour time
            ' and Environment.TickCount.
            If (p_IncludeTimeStamp = True) Then
                logText += PrefixInformation() & _
                           "** " & _
                           TimeStampText(True, True) & _
                           SuffixInformation() & vbCrLf
            End If

            logText += PrefixInformation() & _
                       "** " & _
                       SuffixInformation() & vbCrLf
            logText += PrefixInformation() & _
                       New String("*"c, DIVIDER_SIZE) & _
                       SuffixInformation()

            If (p_AddBlankLineAfterBox = True) Then
                logText += vbCrLf & PrefixInformation() & _
                           SuffixInformation()
            End If

            ' The whole frame goes out in one WriteToLog call.
            WriteToLog(logText)

        End If

    End Sub

    ''' <summary>
    ''' Writes an solid line to the log.
    ''' </summary>
    ''' <param name="p_AddBlankLineBefore">
    ''' Determines whether a blank line is added before the divider.
    ''' </param>
    ''' <param name="p_AddBlankLineAfter">
    ''' Determines whether a blank line is added after the divider.
    ''' </param>
    Public Sub WriteDivider(Optional p_AddBlankLineBefore As Boolean = True,
                            Optional p_AddBlankLineAfter As Boolean = False)

        Dim logText As String

        logText = ""

        'One blank if we need
        If (m_Enabled = True) Then

            If (p_AddBlankLineBefore = True) Then
                logText += PrefixInformation() & SuffixInformation() & vbCrLf
            End If

            logText += PrefixInformation() & _
                       New String("-"c, DIVIDER_SIZE) & _
                       SuffixInformation()

            If (p_AddBlankLineAfter = True) Then
                logText += vbCrLf & PrefixInformation() & _
                           SuffixInformation()
            End If

            WriteToLog(logText)

        End If

    End Sub

    'Writes the String to the log file if necessary.
    Private Sub WriteToLog(p_Text As String)

        If (m_WriteToLogFile = True) Then
            FileUtil.AppendAllText(m_LogFilePath, p_Text)
        End If

    End Sub

    ''' <summary>
    ''' p_IncludeDate controls the date part; the tick count is appended in either case.
    ''' </summary>
    Private Function TimeStampText(p_IncludeDate As Boolean,
                                   p_IncludeTickCount As Boolean) As String

        Dim theTimeStamp As String
        Dim dateTimeNow As Date

        ' Date.Now is read once so the date and the time come from the same instant.
        dateTimeNow = Date.Now

        'The time is the minimum...
        theTimeStamp = Format(dateTimeNow, "HH:mm:ss")

        'Add the date if we have been requested to
        If (p_IncludeDate = True) Then
            theTimeStamp = dateTimeNow.ToShortDateString() & _
                           " " & _
                           theTimeStamp
        End If

        'Add the tick count
        theTimeStamp &= " - " & _
                        Environment.TickCount.ToString()

        Return theTimeStamp

    End Function

End Class
