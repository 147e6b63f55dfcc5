' Sends a user's feedback to a remote web service, with an optional file attached as Base64 text
' along with its file name. Each call clears the public error field first. Any failure, whether
' reading the file or calling the service, is caught. The caller then gets False and can read the
' exception message from that field.
Imports System.IO

Namespace SystemSettings
Public Class UserFeedback

    Private m_strURL As String = "http://203.0.113.10/CustomerService/"
    Private Const SERVICE_URL_ENDPOINT As String = "CustomerService.asmx?op=SendFeedback"
    Public m_strError As String = ""

    Public Sub New(ByVal tstrURL As String)
        ' Replaces the default base address, so every later call goes to the server passed in
        ' here.
        m_strURL = tstrURL
        m_strError = ""
    End Sub

    Public Function SendFeedback(ByVal pStrName As String, ByVal pStrCompany As String, ByVal pIntReason As Integer, ByVal pStrClientVersion As String, ByVal pStrServerVersion As String, ByVal pStrComments As String, ByVal pIntSystemModule As Integer, ByVal pIntSystemObject As Integer, ByVal pStrAttachment As String) As Boolean

        Try

            m_strError = ""

            Dim lobjFeedBackService As VelveTra.CustomerFeedbackWS.CustomerFeedback
            Dim blnBypassWebError As Boolean = False
            Dim strAttachmentbase64 As String
            Dim strFileName As String = ""
            lobjFeedBackService = New VelveTra.CustomerFeedbackWS.CustomerFeedback

            If m_strURL.LastIndexOf("/") + 1 < m_strURL.Length Then
                m_strURL = m_strURL & "/"
            End If

            lobjFeedBackService.Url = m_strURL & SERVICE_URL_ENDPOINT

            strAttachmentbase64 = ""

            ' A Nothing path throws on Trim, and the Catch turns this into a False result.
            If Not pStrAttachment.Trim = "" Then
                Dim lFile As FileInfo
                lFile = New FileInfo(pStrAttachment)
                strFileName = lFile.Name
                Using lFs As IO.FileStream = New IO.FileStream(pStrAttachment, FileMode.Open, FileAccess.Read)
                    ' The buffer is sized to the file length, so an empty file yields an empty
                    ' Base64 string.
                    Dim myData As Byte() = New Byte((lFs.Length - 1)) {}
                    lFs.Read(myData, 0, lFs.Length)
                    strAttachmentbase64 = Convert.ToBase64String(myData)
                    myData = Nothing
                End Using
            End If

            lobjFeedBackService.SendFeedback(pStrName, pStrCompany, pIntReason, pStrClientVersion, pStrServerVersion, pStrComments, pIntSystemModule, pIntSystemObject, strAttachmentbase64, strFileName)

            Return True

        Catch ex As Exception
            ' Callers must read this after a False result, because the next call resets it.
            m_strError = ex.Message
            Return False
        End Try

    End Function

End Class
End Namespace
