' Hands out track numbers from a supply kept both in memory and in a comma-separated block file,
' so the numbers survive a restart. The constructor loads the file into the main queue, and
' numbers given back through RequeueTrackNo go into a second queue that Dequeue always drains
' first. Every change (taking a number, giving one back, adding a block) ends in Flush, which
' drains both queues, rewrites the file and refills the main queue. One mutex guards the queues,
' and Flush and Load re-enter it through AddBlock.
Imports System
Imports System.IO

Imports SkateLib

Public Class cTNBlock

#Region "Event declarations"

#End Region

#Region "Constant declarations"

#End Region

#Region "Type declarations"

#End Region

#Region "Windows Dll function declarations"

#End Region

#Region "Module-level structure variable declarations"

#End Region

#Region "Module-level variable declarations"

    ''' <summary>
    ''' Main supply of track numbers, held as strings in file order.
    ''' </summary>
    Private mobjTNQ As Queue
    ''' <summary>
    ''' Numbers given back through RequeueTrackNo, served before the main queue.
    ''' </summary>
    Private mobjReQ As Queue
    Private mstrBlockFile As String = ""
    Private mstrTempBlockFile As String = ""
    Private mintTestTN As Integer = 0
    Private mainMutex As New System.Threading.Mutex

#End Region

#Region "Initialization and termination"

    Public Sub New(ByVal pBlockFilePath As String)
        mstrBlockFile = pBlockFilePath
        ' The block is written to this sibling file first and then moved over the real one, so the
        ' real file is replaced only after a full write.
        mstrTempBlockFile = mstrBlockFile & ".temp"
        mobjTNQ = New Queue
        mobjReQ = New Queue
        Load()
        If gobjSettings.TestMode Then mintTestTN = 340000
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property Count() As Integer
        Get
            ' Falls back to 0 if the queue cannot be read.
            Try
                Return mobjTNQ.Count
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Returns 0 when both queues are empty, so 0 means "no number available".
    ''' </summary>
    Public Function GetNextTrackNo() As Integer
        mainMutex.WaitOne()
        Dim strTN As String = ""
        Dim pintTN As Integer = 0

        strTN = Dequeue()
        If strTN.Length = 0 Then
            pintTN = 0
        Else
            pintTN = CType(strTN, Integer)
        End If
        mainMutex.ReleaseMutex()
        ' Called after the mutex is released; Flush takes the mutex again itself.
        Flush()

        Return pintTN
    End Function

    ''' <summary>
    ''' Zero and negative values are ignored, which includes the 0 that GetNextTrackNo returns when
    ''' the supply is empty.
    ''' </summary>
    Public Sub RequeueTrackNo(ByVal pTrackNo As Integer)
        mainMutex.WaitOne()
        If pTrackNo > 0 Then mobjReQ.Enqueue(pTrackNo.ToString)
        mainMutex.ReleaseMutex()
        If pTrackNo > 0 Then Flush()
    End Sub

    Public Sub AddBlock(ByVal pBlock As String, Optional ByVal pStartup As Boolean = False)
        mainMutex.WaitOne()
        Dim intCounter As Integer = 0
        ' Empty entries are skipped, so "10,,11" enqueues "10" and "11", and an empty string adds
        ' nothing.
        Dim pArr() As String = Split(pBlock, ",")
        Dim strTN As String = ""
        Dim blnError As Boolean = pArr.Length = 0
        If blnError Then
            Exit Sub
        End If

        For intCounter = 0 To pArr.Length - 1
            strTN = pArr(intCounter)
            If strTN.Length > 0 Then mobjTNQ.Enqueue(strTN)
        Next intCounter
        mainMutex.ReleaseMutex()
        ' Startup loads skip the save, since Flush calls AddBlock this way to refill the queues.
        If Not pStartup And Not blnError Then Flush()
    End Sub

    Public Sub Flush()
        mainMutex.WaitOne()
        Dim strTN As String = ""
        Dim strBlock As String = ""
        Dim intNewCount As Integer = 0
        ' Clears any temp file left by an earlier write that failed before the move.
        If File.Exists(mstrTempBlockFile) Then File.Delete(mstrTempBlockFile)
        ' Draining both queues empties memory. The end rebuilds the supply from the list
        ' just written, with requeued numbers placed in the main queue ahead of the rest.
        strTN = Dequeue()
        Dim objSB As New System.Text.StringBuilder(200)
        Do While strTN.Length > 0
            intNewCount += 1
            If intNewCount > 1 Then objSB.Append(",")
            objSB.Append(strTN)
            strTN = Dequeue()
        Loop
        strBlock = objSB.ToString
        ' If writing or moving fails, the error is logged and the numbers are still put back into
        ' memory below, so the in-memory supply is kept.
        Try
            Using objWriter As New StreamWriter(mstrTempBlockFile)
                objWriter.Write(strBlock)
                objWriter.Flush()
                objWriter.Close()
            End Using
            If File.Exists(mstrTempBlockFile) Then
                If File.Exists(mstrBlockFile) Then File.Delete(mstrBlockFile)
                File.Move(mstrTempBlockFile, mstrBlockFile)
            End If
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        End Try
        ' Refills the main queue; the mutex is already held here, and a Mutex allows the same
        ' thread to acquire it again.
        AddBlock(strBlock, True)
        mainMutex.ReleaseMutex()
    End Sub

#End Region

#Region "Friend methods"

#End Region

#Region "Private methods"

    ''' <summary>
    ''' A missing file leaves strBlock empty, so the queue starts empty.
    ''' </summary>
    Private Sub Load()
        mainMutex.WaitOne()
        Dim strBlock As String = ""
        Dim objReader As StreamReader
        Dim blnerror As Boolean = False
        If File.Exists(mstrBlockFile) Then
            Try
                objReader = New StreamReader(mstrBlockFile)
                strBlock = objReader.ReadToEnd()
                objReader.Close()
                objReader = Nothing
            Catch ex As Exception
                blnerror = True
                If gflgLoggingOn Then
                    Dim vals As New LoggerFieldValues
                    vals.Add("TN Block File", mstrBlockFile)
                    gobjLog.WriteEntry(ex, vals)
                End If
            End Try
        End If
        mainMutex.ReleaseMutex()
        ' On a read error nothing is added, so the queue stays empty.
        If Not blnerror Then AddBlock(strBlock, True)
    End Sub

    ''' <summary>
    ''' With ReQ holding "5" and TNQ holding "10","11", the calls return "5", then "10", then "11",
    ''' then "".
    ''' </summary>
    Private Function Dequeue() As String
        Dim strTN As String = ""
        Try
            If mobjReQ.Count > 0 Then
                strTN = CType(mobjReQ.Dequeue, String)
            Else
                strTN = CType(mobjTNQ.Dequeue, String)
            End If
        Catch ex As Exception
            strTN = ""
        End Try

        Return strTN
    End Function

#End Region

#Region "Event handlers"

#End Region

End Class
