' Carries a SqlException whose message ends in " ~[n]", together with n as an integer error code.
Imports System.Data.SqlClient

Namespace Support
Public Class SQLExceptionWithErrorCode

    Inherits System.Exception


    Private m_SQLErrorCode As Integer

    Public ReadOnly Property SQLErrorCode() As Integer
        Get
            Return m_SQLErrorCode
        End Get
    End Property

    Public Sub New(ByVal ErrorMessage As String, ByVal SqlException As SqlException)

        MyBase.New(ErrorMessage, SqlException)

        If SqlException.Message.EndsWith("]") AndAlso SqlException.Message.Contains(" ~[") Then
            ' Reads the digits between the last " ~[" and the final "]"; for example, "Failed
            ' ~[50010]" gives 50010, and any other message leaves SQLErrorCode at 0.
            m_SQLErrorCode = CInt(SqlException.Message.Substring(SqlException.Message.LastIndexOf(" ~[") + 3, SqlException.Message.Length - (SqlException.Message.LastIndexOf(" ~[") + 3) - 1))
        End If

    End Sub

End Class
End Namespace
