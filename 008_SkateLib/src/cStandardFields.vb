' Keeps an ordered, growable array of cStandardField entries under a team label and lets callers
' add fields, fetch them by position, or find the first one with a given field ID. Each Add
' overload grows the array by one and stores at index Count, so positions follow insertion order.
' Lookups return Nothing instead of raising when nothing fits.
Option Explicit On
Public Class cStandardFields
    ''' <summary>
    ''' Stays Nothing until the first Add; Count and Item rely on catching the resulting exception
    ''' to report 0 and Nothing.
    ''' </summary>
    Private maFields() As cStandardField
    Private mstrTeam As String = ""

    Public ReadOnly Property Count() As Integer
        Get
            Dim intRV As Integer
            Try
                intRV = maFields.Length
            Catch ex As Exception
                intRV = 0
            End Try
            Return intRV
        End Get
    End Property
    Public Property Team() As String
        Get
            Return mstrTeam
        End Get
        Set(ByVal Value As String)
            mstrTeam = Value
        End Set
    End Property
    Public Function Add() As cStandardField
        Dim intIndx As Integer
        Dim pField As cStandardField

        intIndx = Count
        ' ReDim Preserve copies the existing entries into an array one slot longer; with Count at
        ' 0 it creates a one-element array.
        ReDim Preserve maFields(intIndx)

        pField = New cStandardField
        maFields(intIndx) = pField
        Return maFields(intIndx)
    End Function
    Public Function Add(ByVal pField As cStandardField) As cStandardField
        Dim intIndx As Integer

        intIndx = Count
        ReDim Preserve maFields(intIndx)

        ' The caller's instance is stored by reference, so later changes made through either
        ' reference show up in the list.
        maFields(intIndx) = pField
        Return maFields(intIndx)
    End Function
    Public Function Add(ByVal pFieldID As cStandardField.StandardFieldIDs, ByVal pRequired As Boolean, _
                        ByVal pDescription As String) As cStandardField
        Dim intIndx As Integer
        Dim pField As cStandardField

        intIndx = Count
        pField = New cStandardField
        pField.FieldID = pFieldID
        pField.IsRequired = pRequired
        pField.Description = pDescription

        ReDim Preserve maFields(intIndx)
        maFields(intIndx) = pField
        Return maFields(intIndx)
    End Function

    Public Function Item(ByVal Index As Integer) As cStandardField
        Dim pRV As cStandardField
        Try
            pRV = maFields(Index)
        Catch ex As Exception
            pRV = Nothing
        End Try
        Return pRV
    End Function
    Public Function ItemByType(ByVal pType As cStandardField.StandardFieldIDs) As cStandardField
        Dim pRV As cStandardField
        Dim idx As Integer

        Try
            If Count = 0 Then Return Nothing

            ' Returns the first match in insertion order, so if two fields share an ID the earlier
            ' one wins; an aliased ID such as LastName also matches a field stored as
            ' PatientLastName.
            For idx = 0 To Count - 1
                If maFields(idx).FieldID = pType Then
                    Return maFields(idx)
                End If
            Next
            ' not found
            pRV = Nothing
        Catch ex As Exception
            pRV = Nothing
        End Try
        Return pRV
    End Function

End Class
