' Turns a user's insert, update and delete notification flags for one system object on or off, and
' lists the current settings. All three setters call the same stored procedure,
' p_obj_systemobject_update_notification_settings, with the user name and object ID.
' EnableNotification and DisableNotification map an event type to the flags it covers and send
' only those flags, as True or False. SetNotification always sends all three flags explicitly.
' GetNotificationSettings reads the settings back through a separate search procedure.
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Data.SqlClient

Namespace SystemNotification
Public Class SystemNotifcationSettings
    Inherits BaseBusinessObject

    ''' <summary>
    ''' Picks which flags a call touches; All touches every flag at once.
    ''' </summary>
    Enum NotficationEventType
        All = 0
        Insert = 1
        Update = 2
        Delete = 3

    End Enum

    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
    End Sub

    Public Overloads Sub EnableNotification(ByRef SystemObjectID As Integer, EvenType As NotficationEventType)
        Dim Delete As Integer
        Dim Insert As Boolean = False
        Dim Update As Integer = 0
        Delete = 0
        ' Delete and Update use -1 as a marker and Insert uses a Boolean. Below, only whether each
        ' is non-zero or True matters.
        Select Case EvenType
            Case NotficationEventType.Delete
                Delete = -1
            Case NotficationEventType.Insert
                Insert = True
            Case NotficationEventType.Update
                Update = -1
            Case NotficationEventType.All
                Insert = True
                Update = -1
                Delete = -1
        End Select

        Dim lDB As New Database("p_obj_systemobject_update_notification_settings", ConnectString, True)


        lDB.Add("@username", UserName)
        lDB.Add("@id", SystemObjectID)
        If Insert Then
            lDB.Add("@Insert", True)
        End If
        If Update <> 0 Then
            lDB.Add("@Update", True)
        End If
        If Delete <> 0 Then
            lDB.Add("@Delete", True)
        End If

        lDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub
    Public Overloads Sub DisableNotification(ByRef SystemObjectID As Integer, EvenType As NotficationEventType)
        Dim Delete As Integer
        Dim Insert As Boolean = False
        Dim Update As Integer = 0
        Delete = 0
        Select Case EvenType
            Case NotficationEventType.Delete
                Delete = -1
            Case NotficationEventType.Insert
                Insert = True
            Case NotficationEventType.Update
                Update = -1
            Case NotficationEventType.All
                Insert = True
                Update = -1
                Delete = -1
        End Select

        Dim lDB As New Database("p_obj_systemobject_update_notification_settings", ConnectString, True)


        lDB.Add("@username", UserName)
        lDB.Add("@id", SystemObjectID)
        If Insert Then
            lDB.Add("@Insert", False)
        End If
        If Update <> 0 Then
            lDB.Add("@Update", False)
        End If
        If Delete <> 0 Then
            lDB.Add("@Delete", False)
        End If

        lDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' All three flags are sent on every call, so a single call can set a mixed state, such as
    ''' insert on, update off, delete on.
    ''' </summary>
    Public Overloads Sub SetNotification(ByRef SystemObjectID As Integer, Insert As Boolean, Update As Boolean, Delete As Boolean)


        Dim lDB As New Database("p_obj_systemobject_update_notification_settings", ConnectString, True)


        lDB.Add("@username", UserName)
        lDB.Add("@id", SystemObjectID)
        lDB.Add("@Insert", Insert)
        lDB.Add("@Update", Update)
        lDB.Add("@Delete", Delete)
        lDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub


    ''' <summary>
    ''' Returns the search procedure's dataset for the current user unchanged, with default table
    ''' names.
    ''' </summary>
    Function GetNotificationSettings() As DataSet
        Dim lDatabase As New Database("p_obj_systemobject_notification_settings_search", Me.ConnectString, True)
        lDatabase.Add("@username", UserName)
        Return lDatabase.Execute(Database.ResultType.DataSet, False, True)
    End Function


End Class
End Namespace
