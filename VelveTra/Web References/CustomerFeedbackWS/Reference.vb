Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace CustomerFeedbackWS

    ''' <summary>
    ''' Client of the customer feedback web service (SOAP 1.1, document/literal). UserFeedback sets
    ''' the Url before each call.
    ''' </summary>
    <WebServiceBinding(Name:="CustomerFeedbackSoap", [Namespace]:=CustomerFeedback.ServiceNamespace), _
     DesignerCategory("code")> _
    Partial Public Class CustomerFeedback
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' This namespace also qualifies the wrapped request and response elements, and it prefixes
        ''' the SOAPAction, which is this value followed by the method name, as in the attribute on
        ''' SendFeedback.
        ''' </summary>
        Public Const ServiceNamespace As String = "http://tempuri.org/"

        Public Sub New()
            MyBase.New()
            ' The default endpoint is read from application settings. Setting Url after
            ' construction overrides it for every later call on this instance.
            Me.Url = Global.VelveTra.My.MySettings.Default.VelveTra_CustomerFeedbackWS_CustomerFeedback
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "SendFeedback", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Sub SendFeedback(ByVal name As String, ByVal company As String, ByVal reason As Integer, ByVal clientVersion As String, ByVal serverVersion As String, ByVal comments As String, ByVal systemModule As Integer, ByVal systemObject As Integer, ByVal attachmentBase64 As String, ByVal fileName As String)
            ' The arguments are passed in signature order, and the wrapped style sends each one as
            ' a child element named after its parameter. The attachment travels as a Base64
            ' string, so the caller must encode the file before calling.
            Me.Invoke("SendFeedback", New Object() {name, company, reason, clientVersion, serverVersion, comments, systemModule, systemObject, attachmentBase64, fileName})
        End Sub

    End Class

End Namespace
