' Appends timestamped text records to a log file in a given directory and rotates the file by
' renaming it once it passes a size limit. Each of the three writer methods takes the instance's
' mutex and names its caller from the stack trace. It then gets an append writer from
' ResolveLogFile, builds the record in a StringBuilder, writes and closes the file, and releases
' the mutex. Failures in these paths go to the Windows event log through WriteSystemEvent and are
' not thrown to the caller. LoggerFieldValues carries extra name=value lines that the WriteEntry
' overloads append to a record.
Imports LandaRen.Core.Exceptions
Imports System.Text

Public Class Logger

    Public Enum fcLogEntryTypes
        fcError = 0
        fcInfo = 1
        fcWarning = 2
        ''' <summary>
        ''' The aliases share values with fcInfo and fcWarning, so they take the same Select Case
        ''' branches and print INFO and WARNING.
        ''' </summary>
        Information = fcInfo
        Warning = fcWarning
    End Enum

    Private mstrLogPath As String = ""
    Private mstrLogFile As String = ""
    Private mintLogLimit As Integer = 0
    ''' <summary>
    ''' The mutex is unnamed and created per instance, so it serializes writes only among threads
    ''' that share this Logger object.
    ''' </summary>
    Private logLock As Threading.Mutex

#Region " construction "

    Public Sub New(ByVal pLogDirectory As String, ByVal pLogSizeLimit As Integer, Optional ByVal pLogFileName As String = "")

        logLock = New Threading.Mutex()

        Try

            mstrLogPath = Utilities.EnsureBackSlash(pLogDirectory)
            If pLogFileName.Length = 0 Then
                mstrLogFile = "skate.log"
            Else
                mstrLogFile = pLogFileName
            End If
            ' The limit is given in kilobytes and stored in bytes, so 500 becomes 512000. A limit
            ' of 0 makes any non-empty existing file rotate before the next write.
            mintLogLimit = pLogSizeLimit * 1024

        Catch ex As Exception
            WriteSystemEvent("Logger.New", ex.Message, EventLogEntryType.Error)
        End Try

    End Sub

#End Region

#Region " public operations "

    Public Sub WriteEntry( _
                ByVal pType As fcLogEntryTypes, _
                ByVal pDesc As String, _
                Optional ByVal pOpCode As Integer = 0, _
                Optional ByVal pFieldValues As LoggerFieldValues = Nothing)

        logLock.WaitOne()

        Try

            ' StackTrace(1) skips this method's own frame, so frame 0 is the caller and strSource
            ' reads Namespace.Type.Method of that caller.
            Dim st As New StackTrace(1)
            Dim sf As StackFrame = st.GetFrame(0)
            Dim mi As System.Reflection.MemberInfo = sf.GetMethod
            Dim strSource As String = ""

            Dim osBuilder As StringBuilder
            Dim oWriter As IO.StreamWriter
            Dim intWork As Integer

            strSource = mi.DeclaringType.Namespace & "."
            strSource &= mi.DeclaringType.Name & "."
            strSource &= mi.Name

            osBuilder = New StringBuilder(100)
            oWriter = ResolveLogFile()
            If oWriter Is Nothing Then
                ' Exit Sub skips the ReleaseMutex at the end, so the mutex is released here;
                ' otherwise later calls on this instance would block in WaitOne.
                logLock.ReleaseMutex()
                Exit Sub
            End If

            ' The first record line holds the timestamp to hundredths of a second, the level and
            ' the source. Tab-indented lines follow for the version, then the op code with " - "
            ' and the description, then one line per field value.
            osBuilder.Append(Format(Now, "yyyy/MM/dd HH:mm:ss.ff"))
            osBuilder.Append(" ")
            ' A value outside the three listed ones prints nothing between the two spaces.
            Select Case pType
                Case fcLogEntryTypes.fcError
                    osBuilder.Append("ERROR")
                Case fcLogEntryTypes.fcInfo
                    osBuilder.Append("INFO")
                Case fcLogEntryTypes.fcWarning
                    osBuilder.Append("WARNING")
            End Select
            osBuilder.Append(" ")
            osBuilder.Append(strSource)
            osBuilder.Append(ControlChars.CrLf)

            osBuilder.Append(ControlChars.Tab)
            osBuilder.Append("Version: ")
            osBuilder.Append(Application.ProductVersion)
            osBuilder.Append(ControlChars.CrLf)
            osBuilder.Append(ControlChars.Tab)

            osBuilder.Append(pOpCode.ToString)
            osBuilder.Append(" - ")
            osBuilder.Append(pDesc)

            ' Field values are appended in their own Try, so a failure there is reported to the
            ' event log but the record built so far is still written.
            Try
                If pFieldValues Is Nothing = False Then
                    If pFieldValues.Count > 0 Then
                        For intWork = 0 To pFieldValues.Count - 1
                            osBuilder.Append(ControlChars.CrLf)
                            osBuilder.Append(ControlChars.Tab)
                            osBuilder.Append(pFieldValues.Item(intWork))
                        Next
                    End If
                End If
            Catch ex As Exception
                WriteSystemEvent("Logger.WriteEntry_inner", ex.Message, EventLogEntryType.Error)
            End Try

            oWriter.WriteLine(osBuilder.ToString)
            oWriter.Flush()
            ' The writer is closed after every record, which frees the file so the next
            ' ResolveLogFile call can measure or rename it.
            oWriter.Close()
        Catch ex As Exception
            WriteSystemEvent("Logger.WriteEntry_outer", ex.Message, EventLogEntryType.Error)
        End Try

        ' Reached after a normal write and after the outer Catch, so every path except the early
        ' exit releases the mutex here.
        logLock.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' Logs an exception at ERROR level with no op code. The body comes from
    ''' ExceptionHelper.ExceptionAsText, or is a fixed message when pEX is Nothing.
    ''' </summary>
    Public Sub WriteEntry( _
                ByVal pEX As Exception, _
                Optional ByVal pFieldValues As LoggerFieldValues = Nothing)

        logLock.WaitOne()

        Try

            Dim st As New StackTrace(1)
            Dim sf As StackFrame = st.GetFrame(0)
            Dim mi As System.Reflection.MemberInfo = sf.GetMethod
            Dim strSource As String = ""

            Dim osBuilder As StringBuilder
            Dim oWriter As IO.StreamWriter
            Dim intWork As Integer

            strSource = mi.DeclaringType.Namespace & "."
            strSource &= mi.DeclaringType.Name & "."
            strSource &= mi.Name

            osBuilder = New StringBuilder(100)
            oWriter = ResolveLogFile()
            If oWriter Is Nothing Then
                logLock.ReleaseMutex()
                Exit Sub
            End If

            osBuilder.Append(Format(Now, "yyyy/MM/dd HH:mm:ss.ff"))
            osBuilder.Append(" ")
            osBuilder.Append("ERROR")
            osBuilder.Append(" ")
            osBuilder.Append(strSource)
            osBuilder.Append(ControlChars.CrLf)

            osBuilder.Append(ControlChars.Tab)
            osBuilder.Append("Version: ")
            osBuilder.Append(Application.ProductVersion)
            osBuilder.Append(ControlChars.CrLf)

            If pEX Is Nothing = False Then
                osBuilder.Append(ExceptionHelper.ExceptionAsText(pEX))
            Else
                osBuilder.Append("Unexpected error: error could not be identified.")
            End If
            ' These two breaks, plus the break each field value starts with, leave a blank line
            ' between the exception text and the fields.
            osBuilder.Append(ControlChars.CrLf)
            osBuilder.Append(ControlChars.CrLf)

            Try
                If pFieldValues Is Nothing = False Then
                    If pFieldValues.Count > 0 Then
                        For intWork = 0 To pFieldValues.Count - 1
                            osBuilder.Append(ControlChars.CrLf)
                            osBuilder.Append(ControlChars.Tab)
                            osBuilder.Append(pFieldValues.Item(intWork))
                        Next
                    End If
                End If
            Catch ex As Exception
                WriteSystemEvent("Logger.WriteEntry_ex_inner", ex.Message, EventLogEntryType.Error)
            End Try

            oWriter.WriteLine(osBuilder.ToString)
            oWriter.Flush()
            oWriter.Close()
        Catch ex As Exception
            WriteSystemEvent("Logger.WriteEntry_ex_outer", ex.Message, EventLogEntryType.Error)
        End Try

        logLock.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' Writes a DEBUG record with no version line and, when a package is passed, adds its TrackNo
    ''' and PrintStatus on two extra lines.
    ''' </summary>
    Public Sub DebugLog(ByVal pDesc As String, Optional ByRef pSkateItem As SkatePackage = Nothing)

        logLock.WaitOne()

        Try

            Dim st As New StackTrace(1)
            Dim sf As StackFrame = st.GetFrame(0)
            Dim mi As System.Reflection.MemberInfo = sf.GetMethod
            Dim strSource As String = ""

            Dim osBuilder As StringBuilder
            Dim oWriter As IO.StreamWriter
            ' The description is uppercased before it is written, so debug text always appears in
            ' capitals.
            Dim strDesc As String = pDesc.ToUpper

            strSource = mi.DeclaringType.Namespace & "."
            strSource &= mi.DeclaringType.Name & "."
            strSource &= mi.Name

            osBuilder = New StringBuilder(100)
            oWriter = ResolveLogFile()
            If oWriter Is Nothing Then
                logLock.ReleaseMutex()
                Exit Sub
            End If

            osBuilder.Append(Format(Now, "yyyy/MM/dd HH:mm:ss.ff"))
            osBuilder.Append(" ")
            osBuilder.Append("DEBUG")
            osBuilder.Append(" ")
            osBuilder.Append(strSource)
            osBuilder.Append(ControlChars.CrLf)
            osBuilder.Append(ControlChars.Tab)

            osBuilder.Append(strDesc)
            If pSkateItem Is Nothing = False Then
                osBuilder.Append(ControlChars.CrLf)
                osBuilder.Append(ControlChars.Tab)
                osBuilder.Append("TrackNo = ")
                osBuilder.Append(pSkateItem.TrackNo.ToString)
                osBuilder.Append(ControlChars.CrLf)
                osBuilder.Append(ControlChars.Tab)
                osBuilder.Append("Print Status = ")
                osBuilder.Append(pSkateItem.PrintStatus)
            End If

            oWriter.WriteLine(osBuilder.ToString)
            oWriter.Flush()
            oWriter.Close()
        Catch ex As Exception
            ' The event source here is just "Logger", unlike the method-specific sources in the
            ' WriteEntry overloads.
            WriteSystemEvent("Logger", ex.Message, EventLogEntryType.Error)
        End Try

        logLock.ReleaseMutex()

    End Sub

#End Region

#Region " private operations "

    Private Function ResolveLogFile() As IO.StreamWriter
        Try

            ' The directory is created on demand, so the first write to a new location does not
            ' fail.
            If IO.Directory.Exists(mstrLogPath) = False Then
                IO.Directory.CreateDirectory(mstrLogPath)
            End If

            If IO.File.Exists(mstrLogPath & mstrLogFile) = True Then
                Dim oInfo As IO.FileInfo
                oInfo = New IO.FileInfo(mstrLogPath & mstrLogFile)
                ' Size is checked before writing, so the file can exceed the limit by up to one
                ' record before it is rotated.
                If oInfo.Length > mintLogLimit Then
                    ' The full file gets the first unused name formed by appending a number from 2
                    ' upward: "skate.log2", or "skate.log3" if "skate.log2" already exists.
                    Dim intLogNum As Integer = 2
                    Dim strTarget As String = mstrLogFile & intLogNum.ToString
                    While IO.File.Exists(mstrLogPath & strTarget)
                        intLogNum += 1
                        strTarget = mstrLogFile & intLogNum.ToString
                    End While
                    oInfo.MoveTo(mstrLogPath & strTarget)
                End If
                oInfo = Nothing
            End If

            ' Opens the file in append mode. After a rotation, no file exists under the base name,
            ' so a new one is started. The caller must close the writer.
            Return New IO.StreamWriter(mstrLogPath & mstrLogFile, True)

        Catch ex As Exception
            WriteSystemEvent("Logger", ex.Message, EventLogEntryType.Error)
        End Try
        ' Nothing signals any failure, and every caller checks for it and exits without writing.
        Return Nothing
    End Function

#End Region

    Public Sub WriteSystemEvent( _
                    ByVal pSource As String, _
                    ByVal pMessage As String, _
                    ByVal pType As EventLogEntryType)

        Try
            ' Any error from the event log is swallowed, so this last-resort reporter never throws
            ' back into the logging paths that call it.
            EventLog.WriteEntry(pSource, pMessage, pType)
        Catch ex As Exception

        End Try
    End Sub

End Class

Public Class LoggerFieldValues

    ''' <summary>
    ''' Each element holds one "field=value" line, ready to append to a log record.
    ''' </summary>
    Private maFieldValues() As String

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' The array is Nothing until the first Add, so the Catch reports 0.
                Return maFieldValues.Length
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As String
        Get
            Try
                ' An out-of-range index returns "" instead of throwing, so a caller's loop cannot
                ' fail here.
                Return maFieldValues(Index)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    Public Sub Add(ByVal pField As String, ByVal pValue As String)
        Dim intIndex As Integer = Count
        ReDim Preserve maFieldValues(intIndex)
        ' The array grows by one per call; Add("Order", "17") stores "Order=17".
        maFieldValues(intIndex) = pField & "=" & pValue
    End Sub
End Class
