' Maintains a user's list of saved reports through stored procedures. Each call passes the base
' object's user name, a report ID and a report type, system or user. AddReport adds an entry,
' ReportExists checks for one, and Delete removes one.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings

    Public Class UserMyReport
        Inherits Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)
            Me.TableAlias1 = "UserMyReport"
            Me.StoredProcInsert = ""
            Me.StoredProcUpdate = ""
            Me.StoredProcDeleteByID = "p_obj_usermyreport_deletebyid"
            Me.StoredProcSearch = ""
            Me.StoredProcGetByID = "p_obj_usermyreport_getbyid"

        End Sub

        ''' <summary>
        ''' Only the procedure name set in the constructor is used, so the guard below fails only if
        ''' that name is cleared afterwards.
        ''' </summary>
        Public Overloads Sub Delete(ByVal tintEntityID As Integer, Optional ByVal ReportType As enuReportType = enuReportType.System)

            If Me.StoredProcDeleteByID = "" Then
                Throw New Exception("Sorry, this object does not support this functionality")
            End If

            Dim lobjDB As Database = New Database(Me.StoredProcDeleteByID, Me.ConnectString, True)

            lobjDB.Add("@username", Me.UserName)

            lobjDB.Add("@id", tintEntityID)
            ' The enum is sent as its number, 1 for System and 2 for User.
            lobjDB.Add("@ReportType", ReportType)


            lobjDB.Execute(Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' The ID is Int16, so report IDs above 32767 cannot be added through this method.
        ''' </summary>
        Public Sub AddReport(ByVal intID As Int16, Optional ByVal ReportType As enuReportType = enuReportType.System)

            Dim lobjDb As New Support.Database("p_obj_usermyreport_add", Me.ConnectString, True)
            lobjDb.Add("@UserName", Me.UserName)
            lobjDb.Add("@ID", intID)
            lobjDb.Add("@ReportType", ReportType)
            lobjDb.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub


        Public Function ReportExists(ByVal intID As Integer, Optional ByVal ReportType As enuReportType = enuReportType.System) As Boolean

            ' Zero is treated as "no report" and returns at once, without a database call.
            If intID = 0 Then
                Return False
            End If

            Dim lobjDb As New Support.Database("p_obj_usermyreport_existid", Me.ConnectString, True)

            lobjDb.Add("@UserName", Me.UserName)
            lobjDb.Add("@ID", intID)
            lobjDb.Add("@ReportType", ReportType)

            Dim lobjDs As DataSet = lobjDb.Execute(Support.Database.ResultType.DataSet, False, True)

            ' Only a first cell reading "1" counts as present, and any other value returns False.
            ' An empty result has no row 0 and throws.
            If lobjDs.Tables(0).Rows(0).Item(0).ToString.Trim = "1" Then
                Return True
            Else
                Return False
            End If

        End Function

        Public Enum enuReportType
            System = 1
            User = 2
        End Enum

    End Class

End Namespace
