''' <summary>
''' Parses a text file into named sections of key/value entries and answers case-insensitive lookups
''' by section and entry name. Read must run first. It walks the file line by line, opens a new
''' cIniSection for each bracketed line, and hands every other line to the most recently opened
''' section. That section wraps the line in a cIniEntry, which splits it at the first equals sign.
''' GetValue then scans the stored sections and their entries in file order and returns the first
''' match, or an empty string when nothing matches.
''' </summary>
Public Class IniReader

    Private mstrFilePath As String = ""

#Region " constructors "

    Public Sub New(ByVal pFilePath As String)
        mstrFilePath = pFilePath
    End Sub

#End Region

#Region " ReadOnly properties "

    Public ReadOnly Property SectionCount() As Integer
        Get
            Try
                ' maSections stays Nothing until a Read succeeds, so reading Length throws and the
                ' Catch reports 0 sections.
                Return maSections.Length
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

#End Region

#Region " public operations "

    Public Function Read() As Boolean
        Dim oReader As System.IO.StreamReader
        Dim strFromFile As String
        Dim oSection As cIniSection
        ' Sections are gathered here and copied into maSections only after the whole file is read,
        ' so a failed Read leaves any earlier sections unchanged.
        Dim oArray As New ArrayList(10)
        Dim bReply As Boolean = False

        Try
            oReader = New System.IO.StreamReader(mstrFilePath)
            strFromFile = oReader.ReadLine
            While Not strFromFile Is Nothing
                If LineIsSection(strFromFile) = True Then
                    oSection = New cIniSection(strFromFile)
                    oArray.Add(oSection)
                Else
                    ' Every line that is not a header becomes an entry of the current section,
                    ' including blank lines and lines without an equals sign.
                    oSection.Add(strFromFile)
                End If
                strFromFile = oReader.ReadLine
            End While

            maSections = CType(oArray.ToArray(GetType(cIniSection)), cIniSection())
            bReply = True
        Catch ex As Exception
            bReply = False
        End Try

        Try
            ' The close is attempted whether parsing succeeded or failed, and any failure to close
            ' is ignored.
            oReader.Close()
        Catch ex As Exception

        End Try

        Return bReply
    End Function

    Public Function GetValue(ByVal pSection As String, ByVal pEntry As String) As String
        Dim intWork As Integer = 0
        Dim oSection As cIniSection
        Dim oEntry As cIniEntry
        ' Both keys are uppercased once and compared with uppercased names, so matching ignores
        ' case. Names are not trimmed, so a header "[ Main ]" is stored as " Main " and does not
        ' match "Main".
        Dim strSectionToFind As String = pSection.ToUpper
        Dim strEntryToFind As String = pEntry.ToUpper

        If SectionCount = 0 Then
            Return ""
        End If

        For intWork = 0 To SectionCount - 1
            oSection = Item(intWork)
            If oSection.SectionName.ToUpper = strSectionToFind Then
                Exit For
            End If
            ' Clearing the variable at the end of each non-matching pass means that if the loop
            ' ends without Exit For, oSection is Nothing and the check below returns "".
            oSection = Nothing
        Next
        If oSection Is Nothing Then
            Return ""
        End If

        For intWork = 0 To oSection.EntryCount - 1
            oEntry = oSection.Item(intWork)
            If oEntry.EntryName.ToUpper = strEntryToFind Then
                Exit For
            End If
            ' Same pattern as the section search: after a full pass with no match, oEntry is left
            ' as Nothing.
            oEntry = Nothing
        Next
        If oEntry Is Nothing Then
            Return ""
        End If

        Return oEntry.EntryValue
    End Function

#End Region

#Region " friend operations "

    Friend Function Item(ByVal Index As Integer) As cIniSection
        Try
            ' An index outside the array, or a call before Read, returns Nothing instead of
            ' throwing.
            Return maSections(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " private operations "

    Private Function LineIsSection(ByVal pLine As String) As Boolean
        ' The brackets must be the very first and last characters, so a header with surrounding
        ' spaces is treated as an entry line.
        If pLine.StartsWith("[") = True And _
            pLine.EndsWith("]") = True Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region " properties "
    Private maSections As cIniSection()

#End Region


End Class

Friend Class cIniSection

    Private mstrSectionName As String = ""

#Region " constructors "

    Public Sub New(ByVal pName As String)
        ' Trim strips every leading and trailing bracket character, so "[Main]" and "[[Main]]"
        ' both become "Main".
        mstrSectionName = pName.Trim(New Char() {"["c, "]"c})
    End Sub

#End Region

#Region " public properties "

    Public Property SectionName() As String
        Get
            Return mstrSectionName
        End Get
        Set(ByVal Value As String)
            mstrSectionName = Value
        End Set
    End Property

    Public ReadOnly Property EntryCount() As Integer
        Get
            Try
                Return maEntries.Length
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

#End Region

#Region " public operations "

    Public Sub Add(ByVal pLine As String)
        ' EntryCount is 0 while maEntries is Nothing, so the first Add does ReDim maEntries(0),
        ' which gives one slot. Each later call grows the array by one; at length 3, the new entry
        ' goes to index 3.
        Dim intIndex As Integer = EntryCount
        ReDim Preserve maEntries(intIndex)
        maEntries(intIndex) = New cIniEntry(pLine)
    End Sub

    Public Function Item(ByVal Index As Integer) As cIniEntry
        Try
            Return maEntries(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " properties "

    Private maEntries() As cIniEntry

#End Region


End Class


Friend Class cIniEntry

    Private mstrLine As String = ""
    Private mstrEntryName As String = ""
    Private mstrEntryValue As String = ""

#Region " constructors "

    Public Sub New(ByVal pLine As String)
        mstrLine = pLine
        SplitLine()
    End Sub

#End Region

#Region " public properties "

    Public Property Line() As String
        Get
            Return mstrLine
        End Get
        Set(ByVal Value As String)
            mstrLine = Value
        End Set
    End Property

    Public Property EntryName() As String
        Get
            Return mstrEntryName
        End Get
        Set(ByVal Value As String)
            mstrEntryName = Value
        End Set
    End Property

    Public Property EntryValue() As String
        Get
            Return mstrEntryValue
        End Get
        Set(ByVal Value As String)
            mstrEntryValue = Value
        End Set
    End Property

#End Region

#Region " private operations "

    Private Sub SplitLine()
        Dim intLoc As Integer = 0

        ' Only the first equals sign splits the line, so "Path = a=b" gives name "Path" and value
        ' "a=b". A line with no equals sign, or one that starts with it, gets an empty name and
        ' value.
        intLoc = mstrLine.IndexOf("=")
        If intLoc > 0 Then
            mstrEntryName = mstrLine.Substring(0, intLoc).Trim
            mstrEntryValue = mstrLine.Substring(intLoc + 1).Trim
        Else
            mstrEntryName = ""
            mstrEntryValue = ""
        End If
    End Sub

#End Region

End Class
