Option Explicit On

''' <summary>
''' Growable list of custom fields, indexed in the order they were added.
''' </summary>
Public Class cCustomFields
    Private maFields() As cCustomField

    Public Sub New()
        'the default of this class is to create the array with no capacity
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Try
                ' Length throws while the array is still Nothing, and that case counts as 0.
                Count = maFields.Length
            Catch ex As System.Exception
                Count = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Appends a blank field and returns it, so the caller fills it in place.
    ''' </summary>
    Public Function Add() As cCustomField
        Return Add(New cCustomField)
    End Function

    Public Function Add(ByVal pFieldID As Integer, ByVal pFieldType As String, ByVal pFieldName As String, _
                        ByVal pDefaultValue As String, ByVal pRequired As Boolean, ByVal pActualValue As String) As cCustomField
        Return Add(New cCustomField(pFieldID, pFieldType, pFieldName, pDefaultValue, pRequired, pActualValue))
    End Function

    Private Function Add(ByVal pField As cCustomField) As cCustomField
        Dim intNumItems As Integer = Count
        ReDim Preserve maFields(intNumItems)
        maFields(intNumItems) = pField
        Return maFields(intNumItems)
    End Function

    Public Function Item(ByVal Index As Integer) As cCustomField
        ' Returns Nothing for an index outside 0 to Count - 1.
        Try
            Return maFields(Index)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies every field's definition, value and select choices into a new list, so changing the
    ''' copy leaves this list as it is. The dialog's control and label are not copied.
    ''' </summary>
    Public Function Clone() As cCustomFields
        Dim objClone As New cCustomFields
        Dim objField As cCustomField
        Dim objCopy As cCustomField
        Dim intIdx As Integer
        Dim intValue As Integer

        For intIdx = 0 To Count - 1
            objField = maFields(intIdx)
            objCopy = objClone.Add(objField.FieldID, objField.FieldType, objField.FieldName, _
                                   objField.DefaultValue, objField.Required, objField.ActualValue)
            For intValue = 0 To objField.CustomFieldValues.Count - 1
                objCopy.CustomFieldValues.Add(objField.CustomFieldValues.Item(intValue))
            Next
        Next
        Return objClone
    End Function

End Class
