Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SelvaTo

    ''' <summary>
    ''' Client of the database web service that Database uses when its connect string is a URL.
    ''' SOAP 1.1, document/literal; each SOAPAction is ServiceNamespace followed by the method name.
    ''' </summary>
    <WebServiceBinding(Name:="BrivoRixRemoteConnectionSoap", [Namespace]:=BrivoRixRemoteConnection.ServiceNamespace), _
     DesignerCategory("code")> _
    Partial Public Class BrivoRixRemoteConnection
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Qualifies the binding and the wrapped request and response elements of every method
        ''' below. The service must use the same namespace, or the element names will not match.
        ''' </summary>
        Public Const ServiceNamespace As String = "http://tempuri.org/"

        Public Sub New()
            MyBase.New()
            ' The default endpoint comes from application settings. A caller may assign Url after
            ' construction to reach another server.
            Me.Url = Global.VelveTra.My.MySettings.Default.VelveTra_SelvaTo_BrivoRixRemoteConnection
        End Sub

        <SoapDocumentMethod(ServiceNamespace & "UseCompression", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function UseCompression() As Boolean
            ' New Object(-1) {} is an empty array because the operation takes no parameters.
            ' Invoke returns the response values in order, so element 0 holds the Boolean result.
            Dim results() As Object = Me.Invoke("UseCompression", New Object(-1) {})
            Return CType(results(0), Boolean)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ExecuteUnCompressedDataSet", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteUnCompressedDataSet(ByVal pstrXML As String) As DataSet
            ' The request is one XML string. The XML serializer turns the response element back
            ' into a DataSet.
            Dim results() As Object = Me.Invoke("ExecuteUnCompressedDataSet", New Object() {pstrXML})
            Return CType(results(0), DataSet)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ExecuteUnCompressedScalar", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteUnCompressedScalar(ByVal pstrXML As String) As Object
            ' The result is returned as Object with no conversion, so the caller must convert the
            ' scalar to the type it expects.
            Dim results() As Object = Me.Invoke("ExecuteUnCompressedScalar", New Object() {pstrXML})
            Return results(0)
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ExecuteUnCompressedXML", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteUnCompressedXML(ByVal pstrXML As String) As String
            ' The reply is returned as a string exactly as received. No DataSet is built from it
            ' here.
            Dim results() As Object = Me.Invoke("ExecuteUnCompressedXML", New Object() {pstrXML})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Both the request and the result are byte arrays carried in base64Binary elements. This
        ''' method compresses nothing itself, so the caller must pack the request and unpack the
        ''' result in the form the service uses.
        ''' </summary>
        <SoapDocumentMethod(ServiceNamespace & "ExecuteCompressedDataSet", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteCompressedDataSet(<XmlElement(DataType:="base64Binary")> ByVal pbytXML() As Byte) As <XmlElement(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("ExecuteCompressedDataSet", New Object() {pbytXML})
            Return CType(results(0), Byte())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ExecuteCompressedScalar", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteCompressedScalar(<XmlElement(DataType:="base64Binary")> ByVal pbytXML() As Byte) As <XmlElement(DataType:="base64Binary")> Byte()
            ' Unlike ExecuteUnCompressedScalar, the scalar comes back as bytes rather than Object.
            ' The caller has to unpack it and then convert it.
            Dim results() As Object = Me.Invoke("ExecuteCompressedScalar", New Object() {pbytXML})
            Return CType(results(0), Byte())
        End Function

        <SoapDocumentMethod(ServiceNamespace & "ExecuteCompressedXML", RequestNamespace:=ServiceNamespace, ResponseNamespace:=ServiceNamespace, Use:=Description.SoapBindingUse.Literal, ParameterStyle:=SoapParameterStyle.Wrapped)> _
        Public Function ExecuteCompressedXML(<XmlElement(DataType:="base64Binary")> ByVal pbytXML() As Byte) As <XmlElement(DataType:="base64Binary")> Byte()
            ' This returns bytes, not a String. The XML text is available only after the caller
            ' unpacks the result.
            Dim results() As Object = Me.Invoke("ExecuteCompressedXML", New Object() {pbytXML})
            Return CType(results(0), Byte())
        End Function

    End Class

End Namespace
