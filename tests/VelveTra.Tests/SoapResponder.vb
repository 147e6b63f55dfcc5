Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Test helper: answers the database service's SOAP calls on a free localhost port with a fixed
''' table, and keeps each request body.
''' </summary>
Public Class SoapResponder
    Implements IDisposable

    ''' <summary>
    ''' Listens for the database service's calls. Serve takes each request on a background thread.
    ''' </summary>
    Private ReadOnly mobjListener As New HttpListener
    ''' <summary>
    ''' Each entry is "&lt;SOAPAction&gt; &lt;body&gt;". Serve adds under SyncLock on this list.
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)
    Public ReadOnly Url As String
    Public ReadOnly Rows As DataSet

    Public Sub New(ByVal tobjRows As DataSet)
        Rows = tobjRows
        Url = "http://localhost:" & FreePort() & "/BrivoRixRemoteConnection.asmx"
        mobjListener.Prefixes.Add(Url.Substring(0, Url.LastIndexOf("/") + 1))
        mobjListener.Start()
        Dim lobjThread As New Thread(AddressOf Serve)
        ' As a background thread, Serve's loop does not keep the test process alive.
        lobjThread.IsBackground = True
        lobjThread.Start()
    End Sub

    ''' <summary>A port nothing listens on.</summary>
    Public Shared Function FreePort() As Integer
        ' Port 0 makes the system pick an unused loopback port. The listener is stopped so the
        ' port is free again for the caller.
        Dim lobjListener As New TcpListener(IPAddress.Loopback, 0)
        lobjListener.Start()
        FreePort = CType(lobjListener.LocalEndpoint, IPEndPoint).Port
        lobjListener.Stop()
    End Function

    Private Sub Serve()
        Try
            While True
                ' GetContext blocks until a request comes in. It throws once Dispose closes the
                ' listener, which ends the loop through the Catch.
                Dim lobjContext As HttpListenerContext = mobjListener.GetContext()
                Dim lstrBody As String = New StreamReader(lobjContext.Request.InputStream).ReadToEnd()
                Dim lstrAction As String = lobjContext.Request.Headers("SOAPAction").Trim(""""c)
                Dim lstrMethod As String = lstrAction.Substring(lstrAction.LastIndexOf("/") + 1)
                SyncLock Requests
                    Requests.Add(lstrAction & " " & lstrBody)
                End SyncLock
                ' Any method other than ExecuteUnCompressedDataSet is answered with a "false"
                ' result.
                Dim lstrResult As String = "<" & lstrMethod & "Result>false</" & lstrMethod & "Result>"
                If lstrMethod = "ExecuteUnCompressedDataSet" Then
                    Dim lobjWriter As New StringWriter
                    ' The declaration is left off because this XML is embedded inside the SOAP
                    ' envelope built below.
                    Dim lobjSettings As New Xml.XmlWriterSettings With {.OmitXmlDeclaration = True}
                    Using lobjXml As Xml.XmlWriter = Xml.XmlWriter.Create(lobjWriter, lobjSettings)
                        ' The serializer's root is named <method>Result in the tempuri.org
                        ' namespace, so Rows becomes the result element inside the response
                        ' element.
                        Dim lobjSerializer As New Xml.Serialization.XmlSerializer(GetType(DataSet), New Xml.Serialization.XmlRootAttribute(lstrMethod & "Result") With {.Namespace = "http://tempuri.org/"})
                        lobjSerializer.Serialize(lobjXml, Rows)
                    End Using
                    lstrResult = lobjWriter.ToString()
                End If
                Dim lbytReply As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                    "<" & lstrMethod & "Response xmlns=""http://tempuri.org/"">" & lstrResult & "</" & lstrMethod & "Response></soap:Body></soap:Envelope>")
                lobjContext.Response.ContentType = "text/xml; charset=utf-8"
                lobjContext.Response.OutputStream.Write(lbytReply, 0, lbytReply.Length)
                ' Closing the response sends it and frees the connection for the next call.
                lobjContext.Response.Close()
            End While
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mobjListener.Close()
    End Sub

End Class
