Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSRiscCorp
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="Service1Soap", [Namespace]:="http://tempuri.org/")>  _
    Partial Public Class Service1
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            ' The base constructor runs first, then the endpoint is copied from the application
            ' setting once, so a later change to that setting only reaches proxies constructed
            ' afterwards.
            MyBase.New
            Me.Url = My.MySettings.Default.Herramientas_WSRiscCorp_Service1
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/RecibeArchivo", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RecibeArchivo(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal f As Byte(), ByVal fileName As String) As Integer
            ' Invoke sends the bytes as base64 and the file name in one wrapped SOAP request under
            ' the RecibeArchivo action, and hands back the response's values in order.
            Dim results() As Object = Me.Invoke("RecibeArchivo", New Object() {f, fileName})
            ' The response carries only the return value, so its first element is the whole
            ' answer.
            Return CType(results(0),Integer)
        End Function
    End Class
End Namespace
