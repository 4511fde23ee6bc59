' Describes one standard patient or account field: which field it is, whether it must be supplied,
' and a text description, all held as plain settable values with no checks.
Option Explicit On
Public Class cStandardField
    Public Enum StandardFieldIDs
        PatientLastName = 1
        PatientFirstName = 2
        AccountNumber = 3
        MRN = 4
        DOB = 5
        Payer = 6
        PatientInsuranceID = 7
        AdmitDate = 8
        ''' <summary>
        ''' LastName, FirstName and InsuranceID reuse the values of the Patient members (1, 2 and
        ''' 7), so either name selects the same field when IDs are compared.
        ''' </summary>
        LastName = PatientLastName
        FirstName = PatientFirstName
        InsuranceID = PatientInsuranceID
    End Enum

    Private mFieldID As StandardFieldIDs = 0
    Private mflgIsRequired As Boolean = False
    Private mstrDescription As String = ""

    Public Property FieldID() As StandardFieldIDs
        Get
            Return mFieldID
        End Get
        Set(ByVal Value As StandardFieldIDs)
            mFieldID = Value
        End Set
    End Property
    Public Property IsRequired() As Boolean
        Get
            Return mflgIsRequired
        End Get
        Set(ByVal Value As Boolean)
            mflgIsRequired = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

End Class
