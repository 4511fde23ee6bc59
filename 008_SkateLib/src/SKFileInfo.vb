' Holds the metadata for one file in an update list, plus the file's contents as base64 text that
' can be written back to disk. Setting Version parses the dotted string into the four integer
' version fields. A string that does not parse leaves both the string and the fields unchanged and
' rethrows. The numeric properties can be set on their own without rebuilding Version, so the two
' can disagree; SKFileList loads entries that way and leaves Version empty.
Imports System.IO
Public Class SKFileInfo
#Region "Variables"
    Private mstrFileName As String = ""
    Private mintFileSize As Integer = 0
    Private mstrVersion As String = ""
    Private mintVersionMajor As Integer = 0
    Private mintVersionMinor As Integer = 0
    Private mintVersionRevision As Integer = 0
    Private mintVersionBuild As Integer = 0
    ''' <summary>
    ''' Stays at the default Date (year 1) until set; Utilities.ValidDate rejects that, so
    ''' GetXMLOutput writes an empty TimeStamp element for it.
    ''' </summary>
    Private mdtTimeStamp As Date
    ''' <summary>
    ''' Base64 text of the file contents; when it is empty, ExtractImageFile returns without
    ''' touching the target.
    ''' </summary>
    Private mstrFileBuffer As String = ""
    Private mflgRequired As Boolean = False
#End Region
#Region "Properties"
    Public Property Version() As String
        Get
            Version = mstrVersion
        End Get
        Set(ByVal value As String)
            ' The old string is kept so that a failed parse can restore it; ResolveVersionParts
            ' writes the numeric fields only after all four parts convert, so they stay untouched
            ' as well.
            Dim lstrOldVersion As String = mstrVersion
            mstrVersion = value
            Try
                Call ResolveVersionParts()
            Catch
                mstrVersion = lstrOldVersion
                Throw
            End Try
        End Set
    End Property
    Public Property FileName() As String
        Get
            FileName = mstrFileName
        End Get
        Set(ByVal value As String)
            mstrFileName = value
        End Set
    End Property
    Public Property FileSize() As Integer
        Get
            FileSize = mintFileSize
        End Get
        Set(ByVal value As Integer)
            mintFileSize = value
        End Set
    End Property
    ''' <summary>
    ''' Writing this or the other three numeric parts does not change mstrVersion, so Version keeps
    ''' reporting the last string assigned to it.
    ''' </summary>
    Public Property VersionMajor() As Integer
        Get
            VersionMajor = mintVersionMajor
        End Get
        Set(ByVal value As Integer)
            mintVersionMajor = value
        End Set
    End Property
    Public Property VersionMinor() As Integer
        Get
            VersionMinor = mintVersionMinor
        End Get
        Set(ByVal value As Integer)
            mintVersionMinor = value
        End Set
    End Property
    Public Property VersionRevision() As Integer
        Get
            VersionRevision = mintVersionRevision
        End Get
        Set(ByVal value As Integer)
            mintVersionRevision = value
        End Set
    End Property
    Public Property VersionBuild() As Integer
        Get
            VersionBuild = mintVersionBuild
        End Get
        Set(ByVal value As Integer)
            mintVersionBuild = value
        End Set
    End Property
    Public Property TimeStamp() As Date
        Get
            TimeStamp = mdtTimeStamp
        End Get
        Set(ByVal value As Date)
            mdtTimeStamp = value
        End Set
    End Property
    Public Property FileBuffer() As String
        Get
            FileBuffer = mstrFileBuffer
        End Get
        Set(ByVal value As String)
            mstrFileBuffer = value
        End Set
    End Property
    Public Property Required() As Boolean
        Get
            Required = mflgRequired
        End Get
        Set(ByVal value As Boolean)
            mflgRequired = value
        End Set
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Decodes the buffer and writes the bytes to pTargetPath, and FileMode.Create replaces any
    ''' existing file there. Text that is not valid base64 throws in FromBase64String, before the
    ''' file is opened.
    ''' </summary>
    Public Sub ExtractImageFile(ByVal pTargetPath As String)
        Dim lstrBase64Buffer As String

        lstrBase64Buffer = Me.mstrFileBuffer
        If lstrBase64Buffer.Length = 0 Then Exit Sub
        Dim lBuffer() As Byte = System.Convert.FromBase64String(lstrBase64Buffer)
        Dim lstream As New FileStream(pTargetPath, FileMode.Create, FileAccess.Write)
        lstream.Write(lBuffer, 0, lBuffer.Length)
        lstream.Close()
    End Sub
    Private Sub ResolveVersionParts()
        Dim lstrVersionParts() As String
        Dim lintMajor, lintMinor, lintRevision, lintBuild As Integer

        lstrVersionParts = Split(mstrVersion, ".")
        Try
            lintMajor = lstrVersionParts(0)
            lintMinor = lstrVersionParts(1)
            lintRevision = lstrVersionParts(2)
            lintBuild = lstrVersionParts(3)
        Catch ex As Exception
            Throw New ArgumentException("Version must have four numeric parts separated by dots.", ex)
        End Try
        mintVersionMajor = lintMajor
        mintVersionMinor = lintMinor
        mintVersionRevision = lintRevision
        mintVersionBuild = lintBuild
    End Sub
#End Region

End Class
