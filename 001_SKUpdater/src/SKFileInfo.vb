''' <summary>
''' Holds one file's metadata and content for an update list: name, size, a dotted version string
''' with its four integer parts, a timestamp, a required flag, and the whole file as base64 text.
''' Setting Version splits the string into the four part fields through ResolveVersionParts.
''' ExtractImageFile decodes FileBuffer and writes the bytes to a target path, logging any failure
''' through gobjLog.
''' </summary>
Public Class SKFileInfo
    Private mstrFileName As String = ""                     ' File name of file.
    Private mintFileSize As Integer = 0                     ' Size of file in bytes.
    Private mstrVersion As String = ""                      ' Version in x.x.x.x format.
    Private mintVersionMajor As Integer = 0                 ' Major version.
    Private mintVersionMinor As Integer = 0                 ' Minor version.
    Private mintVersionRevision As Integer = 0              ' Version revision.
    Private mintVersionBuild As Integer = 0                 ' Version build.
    ''' <summary>
    ''' No initializer, so this holds the Date default (Nothing, 1/1/0001) until TimeStamp is set.
    ''' </summary>
    Private mdtTimeStamp As Date                            ' File date-time stamp.
    Private mstrFileBuffer As String = ""                   ' Complete file, b64 encoded.
    Private mflgRequired As Boolean = False                 ' True if version must be updated, false otherwise.

    Public Property Version() As String
        Get
            Return mstrVersion
        End Get
        Set(ByVal Value As String)
            mstrVersion = Value
            ' Only this setter fills the four part fields from the string. The part setters never
            ' rebuild mstrVersion, so setting parts on their own leaves Version out of step.
            ResolveVersionParts()
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return mstrFileName
        End Get
        Set(ByVal Value As String)
            mstrFileName = Value
        End Set
    End Property
    Public Property FileSize() As Integer
        Get
            Return mintFileSize
        End Get
        Set(ByVal Value As Integer)
            mintFileSize = Value
        End Set
    End Property
    Public Property VersionMajor() As Integer
        Get
            Return mintVersionMajor
        End Get
        Set(ByVal Value As Integer)
            mintVersionMajor = Value
        End Set
    End Property
    Public Property VersionMinor() As Integer
        Get
            Return mintVersionMinor
        End Get
        Set(ByVal Value As Integer)
            mintVersionMinor = Value
        End Set
    End Property
    Public Property VersionRevision() As Integer
        Get
            Return mintVersionRevision
        End Get
        Set(ByVal Value As Integer)
            mintVersionRevision = Value
        End Set
    End Property
    Public Property VersionBuild() As Integer
        Get
            Return mintVersionBuild
        End Get
        Set(ByVal Value As Integer)
            mintVersionBuild = Value
        End Set
    End Property
    Public Property TimeStamp() As Date
        Get
            Return mdtTimeStamp
        End Get
        Set(ByVal Value As Date)
            mdtTimeStamp = Value
        End Set
    End Property
    Public Property FileBuffer() As String
        Get
            Return mstrFileBuffer
        End Get
        Set(ByVal Value As String)
            mstrFileBuffer = Value
        End Set
    End Property
    Public Property Required() As Boolean
        Get
            Return mflgRequired
        End Get
        Set(ByVal Value As Boolean)
            mflgRequired = Value
        End Set
    End Property

    Public Sub ExtractImageFile(ByVal pTargetPath As String)
        Dim mb64Text As String
        Dim mbytData() As Byte
        Dim mfs As System.IO.FileStream = Nothing

        mb64Text = mstrFileBuffer
        ' An empty buffer returns without creating or truncating the target file.
        If mb64Text.Length = 0 Then Exit Sub
        Try
            ' Text that is not valid base64 throws here, before the stream opens, so no target
            ' file is created and the error is only logged.
            mbytData = System.Convert.FromBase64String(mb64Text)
            ' FileMode.Create replaces any existing file at pTargetPath.
            mfs = New System.IO.FileStream(pTargetPath, IO.FileMode.Create, IO.FileAccess.Write)
            mfs.Write(mbytData, 0, mbytData.Length)
            mfs.Close()
        Catch ex As Exception
            gobjLog.WriteEntry(ex, Nothing)
        Finally
            ' Covers the failed-write path. Calling Close on a stream that is already closed has
            ' no effect.
            If mfs IsNot Nothing Then mfs.Close()
        End Try

    End Sub
    Private Sub ResolveVersionParts()

        Dim mstrParts() As String

        mstrParts = Split(mstrVersion, ".")
        Try
            mintVersionMajor = CInt(mstrParts(0))
            mintVersionMinor = CInt(mstrParts(1))
            mintVersionRevision = CInt(mstrParts(2))
            mintVersionBuild = CInt(mstrParts(3))
        Catch ex As Exception

        End Try
    End Sub
End Class
