Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Exchange reservations with header and item tables. Generic search returns rows from the
  ''' item-level alias, ItemInventoryExchangeItem, not the header.
  ''' </summary>
  Public Class ItemExchangeReservations
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemInventoryExchange"
      TableAlias2 = "ItemInventoryExchange_Meta"
      TableAlias3 = "ItemInventoryExchangeItem"
      TableAlias4 = "ItemInventoryExchangeItem_Meta"
      TableAlias5 = ""
      TableAlias6 = ""
      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "ItemInventoryExchangeItem"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_ItemInventoryExchange_insert"
      StoredProcUpdate = "p_obj_ItemInventoryExchange_update"
      StoredProcDelete = "p_obj_ItemInventoryExchange_delete"
      StoredProcSearch = "p_obj_ItemInventoryExchange_search"
      StoredProcGetByID = "p_obj_ItemInventoryExchange_getbyid"
    End Sub

    ''' <summary>
    ''' User field calls switch TableAlias1 to InventoryTransfer so the base works on that entity's
    ''' user fields.
    ''' </summary>
    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFieldData = MyBase.GetUserFieldData(pIntID)
      TableAlias1 = "ItemInventoryExchange"
    End Function
    Public Overrides Function GetUserFields() As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFields = MyBase.GetUserFields
      TableAlias1 = "ItemInventoryExchange"
    End Function
    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
      ' Put the header alias back so TableAlias1 holds ItemInventoryExchange after the update.
      TableAlias1 = "ItemInventoryExchange"
    End Sub
    Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFields(objDataSet)
      TableAlias1 = "ItemInventoryExchange"
    End Sub
  End Class
End Namespace
