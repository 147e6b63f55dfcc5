' Maps item inventory transfers onto the shared business-object base as a header plus transfer
' lines, with its own insert, update, delete, get and search procedures. GetContractLocation runs
' a separate procedure that returns one value for a contract lot, lot item and reservation. The
' user-field overrides read and write through the InventoryTransfer alias and put
' ItemInventoryTransfer back afterwards.
Option Strict Off
Option Explicit On

Imports VelveTra.Support
Imports VelveTra.Base
Namespace Item
  Public Class ItemTransfer
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemInventoryTransfer"
      TableAlias2 = "ItemInventoryTransfer_Meta"
      TableAlias3 = "ItemInventoryTransferLine"
      TableAlias4 = "ItemInventoryTransferLine_Meta"
      ' Unlike the facility transfer, no Addition tables are mapped here.
      TableAlias5 = ""
      TableAlias6 = ""

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "ItemInventoryTransfer"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_iteminventorytransfer_insert"
      StoredProcUpdate = "p_obj_iteminventorytransfer_update"
      StoredProcDelete = "p_obj_iteminventorytransfer_delete"
      StoredProcSearch = "p_obj_iteminventorytransfer_search"
      StoredProcGetByID = "p_obj_iteminventorytransfer_getbyid"
      StoredProcDeleteByID = "p_obj_iteminventorytransfer_deletebyid"

    End Sub

    ''' <summary>
    ''' Returns the procedure's single scalar value; with Option Strict Off it is converted to
    ''' Integer implicitly, so a result that cannot convert fails at run time with a cast error.
    ''' </summary>
    Public Function GetContractLocation(ByVal pintContractMarkPhaseLotID As Integer, ByVal pintContractMarkPhaseLotItemID As Integer, ByVal pintItemReservationID As Integer) As Integer
      Dim objItemTransferDB As New Database("p_obj_contract_getsitelocation", ConnectString, True)
      objItemTransferDB.Add("@ContractMarkPhaseLotID", pintContractMarkPhaseLotID)
      objItemTransferDB.Add("@ContractMarkPhaseLotItemID", pintContractMarkPhaseLotItemID)
      objItemTransferDB.Add("@ItemReservationID", pintItemReservationID)
      Return (objItemTransferDB.Execute(Database.ResultType.Scalar, False, True))
    End Function
    ''' <summary>
    ''' The base call must stay between the two assignments, because the base reads TableAlias1
    ''' during the call; a throw in the base skips the restore.
    ''' </summary>
    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFieldData = MyBase.GetUserFieldData(pIntID)
      TableAlias1 = "ItemInventoryTransfer"
    End Function
    Public Overrides Function GetUserFields() As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFields = MyBase.GetUserFields
      TableAlias1 = "ItemInventoryTransfer"
    End Function
    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
      TableAlias1 = "ItemInventoryTransfer"
    End Sub
    Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFields(objDataSet)
      TableAlias1 = "ItemInventoryTransfer"
    End Sub
  End Class
End Namespace
