' The SkateServices web-service proxy (client side of the SOAP service the capture client and the
' updater call). Written in the style of the generated Reference.vb beside it; the header type and
' the *CompletedEventArgs live there.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SkateServices
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SkateServicesSoap", [Namespace]:="http://services.example/SkateServices")>  _
    Partial Public Class SkateServices
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Private sKInfoHeaderValueField As SKInfoHeader
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
        End Sub
        
        '''<remarks/>
        Public Property SKInfoHeaderValue() As SKInfoHeader
            Get
                Return Me.sKInfoHeaderValueField
            End Get
            Set
                Me.sKInfoHeaderValueField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetAssignedURL", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAssignedURL(ByVal RHAID As String) As String
            Dim results() As Object = Me.Invoke("GetAssignedURL", New Object() {RHAID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/RP8GetUserFlag", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RP8GetUserFlag(ByVal RHAID As String, ByVal FlagName As String) As String
            Dim results() As Object = Me.Invoke("RP8GetUserFlag", New Object() {RHAID, FlagName})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/RP8ActivateUser", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RP8ActivateUser(ByVal RHAID As String, ByVal Password As String) As String
            Dim results() As Object = Me.Invoke("RP8ActivateUser", New Object() {RHAID, Password})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/RP8GetUserData", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RP8GetUserData(ByVal RHAID As String) As String
            Dim results() As Object = Me.Invoke("RP8GetUserData", New Object() {RHAID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/ValidateCredentials", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidateCredentials(ByVal RHAID As String, ByVal Password As String) As Boolean
            Dim results() As Object = Me.Invoke("ValidateCredentials", New Object() {RHAID, Password})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetTNBlock", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTNBlock(ByVal RHAID As String, ByVal ServerID As Integer) As String
            Dim results() As Object = Me.Invoke("GetTNBlock", New Object() {RHAID, ServerID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/UploadPackage", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadPackage(ByVal PackageXML As String) As Boolean
            Dim results() As Object = Me.Invoke("UploadPackage", New Object() {PackageXML})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/SearchPatients", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SearchPatients(ByVal PatientXML As String) As String
            Dim results() As Object = Me.Invoke("SearchPatients", New Object() {PatientXML})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/UpdateCoversheetNote", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateCoversheetNote(ByVal NoteXML As String, ByVal Operation As String, ByVal ServerID As Integer) As Boolean
            Dim results() As Object = Me.Invoke("UpdateCoversheetNote", New Object() {NoteXML, Operation, ServerID})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetUserSetting", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUserSetting(ByVal RHAID As String, ByVal ServerID As Integer, ByVal SettingName As String) As String
            Dim results() As Object = Me.Invoke("GetUserSetting", New Object() {RHAID, ServerID, SettingName})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetHelpToken", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetHelpToken(ByVal RHAID As String, ByVal ServerID As Integer) As String
            Dim results() As Object = Me.Invoke("GetHelpToken", New Object() {RHAID, ServerID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetPatientPhoto", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetPatientPhoto(ByVal ServerID As Integer, ByVal VisitID As Integer, ByVal HL7VisitID As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetPatientPhoto", New Object() {ServerID, VisitID, HL7VisitID})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetAppLocalVersion", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAppLocalVersion(ByVal ServerID As Integer) As String
            Dim results() As Object = Me.Invoke("GetAppLocalVersion", New Object() {ServerID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetAppUpdateFileList", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAppUpdateFileList(ByVal ServerID As Integer) As String
            Dim results() As Object = Me.Invoke("GetAppUpdateFileList", New Object() {ServerID})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapHeaderAttribute("SKInfoHeaderValue", Direction:=System.Web.Services.Protocols.SoapHeaderDirection.InOut),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/SkateServices/GetAppUpdateFile", RequestNamespace:="http://services.example/SkateServices", ResponseNamespace:="http://services.example/SkateServices", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAppUpdateFile(ByVal ServerID As Integer, ByVal FileName As String) As String
            Dim results() As Object = Me.Invoke("GetAppUpdateFile", New Object() {ServerID, FileName})
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
