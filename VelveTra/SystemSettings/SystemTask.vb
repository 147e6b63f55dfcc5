' Handles system tasks and their executions. Besides the configured procedures, it reads the
' user's to-do list, asks the database to reschedule a task, and logs an execution by building a
' one-row DataSet and sending it as XML.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class SystemTask
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemTask"
        Me.TableAlias2 = "SystemTask_Meta"
        Me.TableAlias3 = "SystemTaskExecutions"
        Me.TableAlias4 = "SystemTaskExecutions_Meta"
        Me.TableAliasSearch = "SystemTask"
        Me.StoredProcInsert = "p_obj_systemtask_insert"
        Me.StoredProcUpdate = "p_obj_systemtask_update"
        Me.StoredProcDelete = "p_obj_systemtask_delete"
        Me.StoredProcSearch = "p_obj_systemtask_search"
        Me.StoredProcGetByID = "p_obj_systemtask_getbyid"
        Me.StoredProcDeleteByID = "p_obj_systemtask_deletebyid"
    End Sub

    ''' <summary>
    ''' Assumes at least one table comes back and names it SystemTasks.
    ''' </summary>
    Public Function GetTodoList() As System.Data.DataSet
        Dim objDB As New Database("p_obj_systemtask_todolist", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        Dim dtsResult As DataSet = objDB.Execute(Database.ResultType.DataSet, False, True)
        dtsResult.Tables(0).TableName = "SystemTasks"
        Return dtsResult
    End Function

    ''' <summary>
    ''' Leaves rescheduling entirely to the stored procedure: only the task ID and user name are
    ''' passed, and the scalar result is ignored.
    ''' </summary>
    Public Sub AutoReshedule(ByVal pTaskID As Integer)
        Dim objDB As New Database("p_obj_systemtask_reshedule", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@TaskID", pTaskID)
        objDB.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    ''' <summary>
    ''' Columns are added without types, so they default to String. An execution ID of 0 leaves
    ''' SystemTaskExecutionID null, and GetXml omits null columns. For example, (7, 0, 1, "done")
    ''' yields a SystemTaskExecution element holding only SystemTaskID 7, Status 1 and Message done.
    ''' Returns the procedure's scalar converted to Integer.
    ''' </summary>
    Public Function Logexecution(ByVal pTaskID As Integer, ByVal PExecutionID As Integer, ByVal pStatus As Integer, ByVal pMessage As String) As Integer
        Dim dtsExecutions As New DataSet
        Dim dttExecutions As New DataTable("SystemTaskExecution")
        dttExecutions.Columns.Add("SystemTaskExecutionID")
        dttExecutions.Columns.Add("SystemTaskID")
        dttExecutions.Columns.Add("Status")
        dttExecutions.Columns.Add("Message")
        Dim dtrExecutions As DataRow
        dtrExecutions = dttExecutions.NewRow
        If PExecutionID <> 0 Then
            dtrExecutions("SystemTaskExecutionID") = PExecutionID
        End If
        dtrExecutions("SystemTaskID") = pTaskID
        dtrExecutions("Status") = pStatus
        dtrExecutions("Message") = pMessage
        dttExecutions.Rows.Add(dtrExecutions)
        dtsExecutions.Tables.Add(dttExecutions)

        Dim objDB As New Database("p_obj_systemtask_execute", Me.ConnectString, True)
        objDB.Add("@username", Me.UserName)
        objDB.Add("@XML", dtsExecutions.GetXml)
        Return objDB.Execute(Database.ResultType.Scalar, False, True)
    End Function

End Class
End Namespace
