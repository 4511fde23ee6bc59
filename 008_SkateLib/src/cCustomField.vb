Imports System.Windows.Forms

''' <summary>
''' One custom field of a server or patient: its definition (ID, type letter, name, default,
''' required flag), the value entered for it, the choices of a select field, and the control and
''' label the capture dialog builds for it.
''' </summary>
Public Class cCustomField
    Private mintFieldID As Integer = 0
    Private mstrFieldType As String = ""
    Private mstrFieldName As String = ""
    Private mstrDefaultValue As String = ""
    Private mflgRequired As Boolean = False
    Private mstrActualValue As String = ""
    Private mobjFieldValues As New cCustomFieldValues
    Private mobjFieldControl As Control
    Private mobjFieldLabel As Label

    Public Sub New()
        ' The default action when calling new - blank field
    End Sub

    Public Sub New(ByVal pFieldID As Integer, ByVal pFieldType As String, ByVal pFieldName As String, _
                   ByVal pDefaultValue As String, ByVal pRequired As Boolean, ByVal pActualValue As String)
        mintFieldID = pFieldID
        mstrFieldType = pFieldType
        mstrFieldName = pFieldName
        mstrDefaultValue = pDefaultValue
        mflgRequired = pRequired
        mstrActualValue = pActualValue
    End Sub

    Public Property FieldID() As Integer
        Get
            Return mintFieldID
        End Get
        Set(ByVal Value As Integer)
            mintFieldID = Value
        End Set
    End Property

    ''' <summary>
    ''' One letter: T text, D date, B boolean, N number, S select (the choices are in
    ''' CustomFieldValues).
    ''' </summary>
    Public Property FieldType() As String
        Get
            Return mstrFieldType
        End Get
        Set(ByVal Value As String)
            mstrFieldType = Value
        End Set
    End Property

    Public Property FieldName() As String
        Get
            Return mstrFieldName
        End Get
        Set(ByVal Value As String)
            mstrFieldName = Value
        End Set
    End Property

    Public Property DefaultValue() As String
        Get
            Return mstrDefaultValue
        End Get
        Set(ByVal Value As String)
            mstrDefaultValue = Value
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

    Public Property ActualValue() As String
        Get
            Return mstrActualValue
        End Get
        Set(ByVal Value As String)
            mstrActualValue = Value
        End Set
    End Property

    Public Property CustomFieldValues() As cCustomFieldValues
        Get
            Return mobjFieldValues
        End Get
        Set(ByVal Value As cCustomFieldValues)
            mobjFieldValues = Value
        End Set
    End Property

    Public Property FieldControl() As Control
        Get
            Return mobjFieldControl
        End Get
        Set(ByVal Value As Control)
            mobjFieldControl = Value
        End Set
    End Property

    Public Property FieldLabel() As Label
        Get
            Return mobjFieldLabel
        End Get
        Set(ByVal Value As Label)
            mobjFieldLabel = Value
        End Set
    End Property

End Class
