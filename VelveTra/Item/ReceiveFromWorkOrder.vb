' Handles receipts of inventory from work orders: the base business object covers the header
' through its procedures, while the extra methods run dedicated procedures for the receipt's
' lines. Callers can list completed work orders, add one to a transaction with AddWorkOrder, read
' lines with GetInventoryLines, and send changes or deletions as the XML of a whole DataSet. Each
' of these calls passes the current UserName, and the user-field overrides borrow the
' InventoryTransfer alias before restoring ReceiveFromWorkOrder.
Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  Public Class ReceiveFromWorkOrder
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ReceiveFromWorkOrder"
      TableAlias2 = "ReceiveFromWorkOrder_Meta"
      TableAlias3 = ""
      TableAlias4 = ""
      TableAlias5 = ""
      TableAlias6 = ""

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = ""

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_iteminventoryreceivefromworkorder_insert"
      StoredProcUpdate = "p_obj_iteminventoryreceivefromworkorder_update"
      StoredProcDelete = "p_obj_iteminventoryreceivefromworkorder_delete"
      StoredProcSearch = "p_obj_iteminventoryreceivefromworkorder_search"
      StoredProcGetByID = "p_obj_iteminventoryreceivefromworkorder_getbyid"
      StoredProcDeleteByID = "p_obj_iteminventoryreceivefromworkorder_deletebyid"
    End Sub

    Public Function GetInventoryLines(ByVal pTransactionID As Integer) As DataSet
      Dim objDataSet As DataSet
      Dim objLineDB As New Database("p_obj_iteminventoryreceivefromworkorder_getlines", ConnectString, True)
      objLineDB.Add("@UserName", UserName)
      objLineDB.Add("@ID", pTransactionID)
      objDataSet = objLineDB.Execute(Database.ResultType.DataSet, False, True)
      ' Only the first result table is renamed, so a result with no tables fails here with an
      ' index error.
      objDataSet.Tables(0).TableName = "ReceiveFromWorkOrderLines"
      Return objDataSet
    End Function

    ''' <summary>
    ''' The whole DataSet is serialized with GetXml, so every table and row it holds goes to the
    ''' procedure in one call.
    ''' </summary>
    Public Sub UpdateInventoryLine(ByVal pXML As DataSet)
      Dim objLineDB As New Database("p_obj_iteminventoryreceivefromworkorder_update_line", ConnectString, True)
      objLineDB.Add("@UserName", UserName)
      objLineDB.Add("@XML", pXML.GetXml())
      ' The no-argument Execute is used, so any result the procedure produces is discarded.
      objLineDB.Execute()
    End Sub

    ''' <summary>
    ''' The lines to delete are identified only by the rows in the passed DataSet's XML.
    ''' </summary>
    Public Sub DeleteInventoryLines(ByVal pXML As DataSet)
      Dim objLineDB As New Database("p_obj_iteminventoryreceivefromworkorder_deletelines", ConnectString, True)
      objLineDB.Add("@UserName", UserName)
      objLineDB.Add("@XML", pXML.GetXml())
      objLineDB.Execute()
    End Sub

    Public Function GetCompletedWorkOrders(ByVal pTransactionID As Integer, ByVal pID As Integer, ByVal pName As String) As DataSet
      Dim objWorkOrdersDB As New Database("p_obj_iteminventoryreceivefromworkorder_get_completed_workorders", ConnectString, True)
      objWorkOrdersDB.Add("@UserName", UserName)
      objWorkOrdersDB.Add("@TransactionID", pTransactionID)
      ' A zero ID leaves @ID out of the call entirely, so the procedure does not receive 0 for it.
      ' Any other value, such as 42, is sent.
      If pID <> 0 Then
        objWorkOrdersDB.Add("@ID", pID)
      End If
      objWorkOrdersDB.Add("@Name", pName)
      Return objWorkOrdersDB.Execute(Database.ResultType.DataSet, False, True)
    End Function

    ''' <summary>
    ''' Returns the DataSet the add-line procedure produces, with its table names left as the
    ''' database returned them.
    ''' </summary>
    Public Function AddWorkOrder(ByVal pTransactionID As Integer, ByVal pProductionWorkOrderID As Integer) As DataSet
      Dim objWOLInesDB As New Database("p_obj_iteminventoryreceivefromworkorder_add_line", ConnectString, True)
      objWOLInesDB.Add("@UserName", UserName)
      objWOLInesDB.Add("@TransactionID", pTransactionID)
      objWOLInesDB.Add("@ProductionWorkOrderID", pProductionWorkOrderID)
      Return objWOLInesDB.Execute(Database.ResultType.DataSet, False, True)
    End Function

#Region "User Fields"
    ''' <summary>
    ''' TableAlias1 is restored to ReceiveFromWorkOrder afterwards; a throw in the base call leaves
    ''' InventoryTransfer in place.
    ''' </summary>
    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFieldData = MyBase.GetUserFieldData(pIntID)
      TableAlias1 = "ReceiveFromWorkOrder"
    End Function
    Public Overrides Function GetUserFields() As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFields = MyBase.GetUserFields
      TableAlias1 = "ReceiveFromWorkOrder"
    End Function
    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
      TableAlias1 = "ReceiveFromWorkOrder"
    End Sub
    Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFields(objDataSet)
      TableAlias1 = "ReceiveFromWorkOrder"
    End Sub

#End Region

  End Class
End Namespace
