' Handles user records, login and logout, session tracking and permission lookups, each through
' its own stored procedure. Insert and Update send the user DataSet as XML plus its Notes column.
' The permission methods turn any failure into False or Nothing instead of letting the exception
' reach the caller. Login and Logout take the user name as an argument rather than using the
' instance's UserName.
Namespace SystemSettings
Public Class User
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Besides the user aliases, sets TableAlias3 and TableAlias4 to the UserRole names.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        TableAlias1 = "User"
        TableAlias2 = "User_Meta"
        TableAlias3 = "UserRole"
        TableAlias4 = "UserRole_Meta"
        TableAliasSearch = "User"
        StoredProcInsert = "p_obj_User_insert"
        StoredProcUpdate = "p_obj_User_update"
        StoredProcDelete = "p_obj_User_delete"
        StoredProcSearch = "p_obj_User_search"
        StoredProcGetByID = "p_obj_User_getbyid"
        StoredProcImport = "p_obj_user_import"
        StoredProcExport = "p_obj_User_export"
    End Sub
    ''' <summary>
    ''' Sends the supplied credentials, mode and machine name and returns whatever DataSet the login
    ''' procedure produces. No success check is made here.
    ''' </summary>
    Public Function Login(ByVal tstrUserName As String, ByVal tstrPassword As String, ByVal pintMode As Integer, ByVal pMachineName As String) As DataSet
        With New VelveTra.Support.Database("p_obj_user_login", ConnectString, True)
            .Add("@UserName", tstrUserName)
            .Add("@Password", tstrPassword)
            .Add("@Mode", pintMode)
            .Add("@MachineName", pMachineName)
            Login = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    ''' <summary>
    ''' Every identifier arrives as a string and is passed straight through; nothing is returned.
    ''' </summary>
    Public Sub Logout(ByVal tstrUserName As String, ByVal tintUserID As String, ByVal pstrSession As String, ByVal WinSession As String, ByVal pSessionLogID As String)
        With New VelveTra.Support.Database("p_obj_user_logout", ConnectString, True)
            .Add("@UserName", tstrUserName)
            .Add("@UserID", tintUserID)
            .Add("@SessionID", pstrSession)
            .Add("@WSession", WinSession)
            .Add("@SessionLogID", pSessionLogID)
            .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End With
    End Sub

    ''' <summary>
    ''' Returns 0 without a database call when StoredProcInsert is empty; otherwise the procedure's
    ''' scalar becomes the Integer result.
    ''' </summary>
    Public Overrides Function Insert(ByVal tobjDataSet As DataSet) As Integer
        If StoredProcInsert = "" Then
        Else
            With New VelveTra.Support.Database(StoredProcInsert, ConnectString, True)
                .Add("@UserName", UserName)
                .Add("@XML", tobjDataSet.GetXml)
                ' A DBNull Notes value is sent as an empty string. IIf evaluates both branches,
                ' and both read the same cell, so the first row and a Notes column must exist.
                .Add("@Notes", IIf(Not IsDBNull(tobjDataSet.Tables(0).Rows(0)("Notes")), tobjDataSet.Tables(0).Rows(0)("Notes"), ""))
                Insert = .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With
        End If
    End Function
    ''' <summary>
    ''' The Object parameter is late-bound, and Notes is handled the same way as in Insert.
    ''' </summary>
    Public Overrides Sub Update(ByVal tobjDataSet As Object)
        If StoredProcUpdate = "" Then
        Else
            With New VelveTra.Support.Database(StoredProcUpdate, ConnectString, True)
                .Add("@UserName", UserName)
                .Add("@XML", tobjDataSet.GetXml)
                .Add("@Notes", IIf(Not IsDBNull(tobjDataSet.Tables(0).Rows(0)("Notes")), tobjDataSet.Tables(0).Rows(0)("Notes"), ""))
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With
        End If
    End Sub
    Public Function GetSessions() As DataSet
        With New VelveTra.Support.Database("p_obj_user_get_sessions", ConnectString, True)
            .Add("@UserName", UserName)
            GetSessions = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
        End With
    End Function
    ''' <summary>
    ''' Guarded by StoredProcUpdate even though it calls p_obj_user_update_session, so clearing the
    ''' update procedure name also skips session updates. The old and new session IDs are both sent.
    ''' </summary>
    Public Sub UpdateSession(ByVal tintUserID As Integer, ByVal tstrSessionID As String, ByVal poldSessionID As String, ByVal WinSession As String, ByVal pSessionLogID As String, ByVal pComputerName As String)
        If StoredProcUpdate = "" Then
        Else
            With New VelveTra.Support.Database("p_obj_user_update_session", ConnectString, True)
                .Add("@UserName", UserName)
                .Add("@id", tintUserID)
                .Add("@SessionID", tstrSessionID)
                .Add("@OldSessionID", poldSessionID)
                .Add("@WSession", WinSession)
                .Add("@SessionLogID", pSessionLogID)
                .Add("@ComputerName", pComputerName)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With
        End If
    End Sub
    ''' <summary>
    ''' Any exception from the procedure is swallowed and Nothing is returned, so callers must test
    ''' for Nothing rather than catch. GetAllReportPermissions below behaves the same way.
    ''' </summary>
    Public Function GetAllSystemObjectPermissions() As DataSet
        With New VelveTra.Support.Database("p_obj_user_get_systemobject_permissions", ConnectString, True)
            .Add("@UserName", UserName)
            Try
                GetAllSystemObjectPermissions = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            Catch ex As Exception
                GetAllSystemObjectPermissions = Nothing
            End Try
        End With
    End Function
    Public Function GetAllReportPermissions() As DataSet
        With New VelveTra.Support.Database("p_obj_user_get_allowed_reports", ConnectString, True)
            .Add("@UserName", UserName)
            Try
                GetAllReportPermissions = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            Catch ex As Exception
                GetAllReportPermissions = Nothing
            End Try
        End With
    End Function
    ''' <summary>
    ''' Starts at True and becomes False only if Execute throws, so a denial must surface as an
    ''' error from the procedure; the scalar value itself is ignored.
    ''' </summary>
    Public Function VerifyUserPermissionsBySystemObjectID(ByVal intSystemObject As Integer, ByVal pAction As VelveTra.Base.BaseBusinessObject.enuPermissionType) As Boolean
        VerifyUserPermissionsBySystemObjectID = True
        With New VelveTra.Support.Database("p_sup_get_user_object_permissions", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@SystemObjectID", intSystemObject)

            ' Maps the enum to fixed upper-case text; for example, enuPermissionType.Update sends
            ' "UPDATE". A value outside these five cases adds no @action parameter.
            Select Case pAction
                Case VelveTra.Base.BaseBusinessObject.enuPermissionType.Administrator
                    .Add("@action", "ADMIN")
                Case VelveTra.Base.BaseBusinessObject.enuPermissionType.Delete
                    .Add("@action", "DELETE")
                Case VelveTra.Base.BaseBusinessObject.enuPermissionType.Insert
                    .Add("@action", "INSERT")
                Case VelveTra.Base.BaseBusinessObject.enuPermissionType.Read
                    .Add("@action", "READ")
                Case VelveTra.Base.BaseBusinessObject.enuPermissionType.Update
                    .Add("@action", "UPDATE")
            End Select
            Try
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            Catch ex As Exception
                VerifyUserPermissionsBySystemObjectID = False
            End Try
        End With
    End Function
    ''' <summary>
    ''' Follows the same throw-means-denied rule, but the action text is the enuSystemAction member
    ''' name from ToString, so renaming a member changes what the procedure receives.
    ''' </summary>
    Public Function VerifyUserPermissionsBySystemObjectID1(ByVal intSystemObject As Integer, ByVal pAction As VelveTra.Base.BaseBusinessObject.enuSystemAction) As Boolean
        VerifyUserPermissionsBySystemObjectID1 = True
        With New VelveTra.Support.Database("p_sup_get_user_object_permissions", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@SystemObjectID", intSystemObject)
            .Add("@action", pAction.ToString)
            Try
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            Catch ex As Exception
                VerifyUserPermissionsBySystemObjectID1 = False
            End Try
        End With
    End Function
    ''' <summary>
    ''' Sends the action as the enum member name plus the IncludeRead flag, which is False unless
    ''' given. Errors return Nothing.
    ''' </summary>
    Public Function GetUserFacilitiesBySystemObjectPermission(ByVal intSystemObject As Integer, ByVal pAction As VelveTra.Base.BaseBusinessObject.enuSystemAction, Optional ByVal IncludeRead As Boolean = False) As DataSet
        With New VelveTra.Support.Database("p_obj_user_get_facilities_by_object", ConnectString, True)
            .Add("@UserName", UserName)
            .Add("@SystemObjectID", intSystemObject)
            .Add("@action", pAction.ToString)
            .Add("@IncludeRead", IncludeRead)
            Try
                GetUserFacilitiesBySystemObjectPermission = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            Catch ex As Exception
                GetUserFacilitiesBySystemObjectPermission = Nothing
            End Try
        End With
    End Function
    ''' <summary>
    ''' Defaults to False and stays False on any exception, an empty result or a result with no
    ''' rows; otherwise the first row's Return column is converted to Boolean.
    ''' </summary>
    Public Function GetUserCanResetLayoutsGlobally() As Boolean
        Dim lblnCanReset As Boolean = False
        With New VelveTra.Support.Database("p_obj_user_get_reset_gridlayouts_enabled", ConnectString, True)
            .Add("@UserName", UserName)
            Try
                Dim lobjDS As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                If lobjDS.Tables.Count > 0 AndAlso
                    lobjDS.Tables(0).Rows.Count > 0 Then
                    ' A DBNull in Return fails the Boolean conversion, which is caught, leaving
                    ' False.
                    lblnCanReset = lobjDS.Tables(0).Rows(0)("Return")
                End If
            Catch ex As Exception
            End Try
        End With
        Return lblnCanReset
    End Function
End Class
End Namespace
