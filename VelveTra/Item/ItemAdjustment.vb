' Binds inventory-adjustment records to the shared business-object base by setting its table
' aliases and stored procedure names, with adjustment lines held in the third and fourth aliases.
' The four user-field overrides point TableAlias1 at InventoryTransfer, call the base, and then
' put the ItemInventoryAdjustment alias back.
Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  Public Class ItemAdjustment
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemInventoryAdjustment"
      TableAlias2 = "ItemInventoryAdjustment_Meta"
      TableAlias3 = "ItemInventoryAdjustmentItem"
      TableAlias4 = "ItemInventoryAdjustmentItem_Meta"
      ' The fifth and sixth aliases are cleared, so no extra tables are mapped for this object.
      TableAlias5 = ""
      TableAlias6 = ""
      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "ItemInventoryAdjustment"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_iteminventoryadjustment_insert"
      StoredProcUpdate = "p_obj_iteminventoryadjustment_update"
      StoredProcDelete = "p_obj_iteminventoryadjustment_delete"
      StoredProcSearch = "p_obj_iteminventoryadjustment_search"
      StoredProcGetByID = "p_obj_iteminventoryadjustment_getbyid"
    End Sub

    ''' <summary>
    ''' The alias is swapped only around the base call. If the base call throws, the restore line is
    ''' never reached and TableAlias1 keeps InventoryTransfer for later calls on this instance.
    ''' </summary>
    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFieldData = MyBase.GetUserFieldData(pIntID)
      TableAlias1 = "ItemInventoryAdjustment"
    End Function
    Public Overrides Function GetUserFields() As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFields = MyBase.GetUserFields
      TableAlias1 = "ItemInventoryAdjustment"
    End Function
    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
      TableAlias1 = "ItemInventoryAdjustment"
    End Sub
    Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFields(objDataSet)
      TableAlias1 = "ItemInventoryAdjustment"
    End Sub
  End Class
End Namespace
