Option Strict On
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Security.Cryptography

Namespace Support
Public Class [Global]


	''' <summary>
	''' Returns at once, so every Log call in this library writes nothing; SQL errors reach a file
	''' only through LogDeadlock.
	''' </summary>
	Public Shared Sub Log(ByVal astrMessage As String, ByVal astrSource As String)

        ' Logging no longer being used throughout this library. Logging now takes place inside of
        ' the Database class using the LogDeadlock function.

        Return

	End Sub

End Class
End Namespace
