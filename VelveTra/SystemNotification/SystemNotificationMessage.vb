' Manages the state of system notification messages. The constructor points the inherited insert,
' update, delete, search and get-by-ID operations at the message procedures. MarkAsProcessing,
' MarkAsProcessed, MarkAsFailed and Reset each call their own procedure for one message ID, always
' with the current user name. Nothing in this class enforces an order among these calls.
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Data.SqlClient

Namespace SystemNotification
Public Class SystemNotificationMessage
    Inherits BaseBusinessObject

    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        
        ' These aliases and procedure names configure the inherited operations; the class adds no
        ' table handling of its own.
        TableAlias1 = "SystemNotificationMessage"
        TableAlias2 = "SystemNotificationMessage_Meta"
        TableAliasSearch = "SystemNotificationMessage"
        StoredProcInsert = "p_obj_systemnotificationmessage_insert"
        StoredProcUpdate = "p_obj_systemnotificationmessage_update"
        StoredProcDelete = "p_obj_systemnotificationmessage_delete"
        StoredProcSearch = "p_obj_systemnotificationmessage_search"
        StoredProcGetByID = "p_obj_systemnotificationmessage_getbyid"
        StoredProcDeleteByID = "p_obj_systemnotificationmessage_deletebyid"

    End Sub



    ''' <summary>
    ''' The procedure's scalar result decides the outcome: 0 returns True, and any other value
    ''' returns False. For example, a result of 1 gives False.
    ''' </summary>
    Function MarkAsProcessing(ByVal MessageID As Integer) As Boolean
        Dim lDB As New Database("p_obj_systemnotificationmessage_markasprocessing", ConnectString, True)

        lDB.Add("@username", UserName)
        lDB.Add("@ID", MessageID)

        Dim result As Integer = lDB.Execute(Database.ResultType.Scalar, False, True)
        If result = 0 Then

            Return True
        Else

            Return False

        End If
    End Function

    Sub MarkAsProcessed(ByVal MessageID As Integer, Optional Notes As String = Nothing)
        Dim lDB As New Database("p_obj_systemnotificationmessage_markasprocessed", ConnectString, True)

        lDB.Add("@username", UserName)
        lDB.Add("@ID", MessageID)
        ' Notes are sent only when non-empty, so both Nothing and an empty string leave @notes
        ' out.
        If Not String.IsNullOrEmpty(Notes) Then lDB.Add("@notes", Notes)
        Dim result As Integer = lDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    Sub MarkAsFailed(ByVal MessageID As Integer, ByVal Notes As String)
        Dim lDB As New Database("p_obj_systemnotificationmessage_markasfailed", ConnectString, True)

        lDB.Add("@username", UserName)
        lDB.Add("@ID", MessageID)
        ' Unlike MarkAsProcessed, @Notes is sent on every call, whatever its value.
        lDB.Add("@Notes", Notes)

        Dim result As Integer = lDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    Sub Reset(ByVal MessageID As Integer)
        Dim lDB As New Database("p_obj_systemnotificationmessage_reset", ConnectString, True)

        lDB.Add("@username", UserName)
        lDB.Add("@ID", MessageID)

        Dim result As Integer = lDB.Execute(Database.ResultType.Scalar, False, True)


    End Sub
End Class
End Namespace
