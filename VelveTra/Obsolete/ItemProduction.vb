' Maps production records onto the shared business-object base as a header with outgoing and
' incoming inventory tables. It also adds GetItemCuts, which returns a DataSet of cuts for a
' reservation and item.
Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base


Namespace Obsolete
  Public Class ItemProduction
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemInventoryProduction"
      TableAlias2 = "ItemInventoryProduction_Meta"
      TableAlias3 = "ItemInventoryOut"
      TableAlias4 = "ItemInventoryOut_Meta"
      TableAlias5 = "ItemInventoryIn"
      TableAlias6 = "ItemInventoryIn_Meta"

      ' Generic searches return data from the transfer alias, not from the production header alias
      ' set above.
      TableAliasSearch = "ItemInventoryTransfer"
      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_iteminventoryProduction_insert"
      StoredProcUpdate = "p_obj_iteminventoryProduction_update"
      StoredProcDelete = "p_obj_iteminventoryProduction_delete"
      StoredProcSearch = "p_obj_iteminventoryProduction_search"
      StoredProcGetByID = "p_obj_iteminventoryProduction_getbyid"
    End Sub

    Public Function GetItemCuts(ByVal pintReservationID As Integer, ByVal pintItemID As Integer) As DataSet
      ' Only the two IDs are passed; no user name is sent to this procedure.
      Dim objWOTDB As New Database("p_obj_ItemReservation_Getcuts", ConnectString, True)
      objWOTDB.Add("@ItemReservationID", pintReservationID)
      objWOTDB.Add("@ItemID", pintItemID)
      Return objWOTDB.Execute(Database.ResultType.DataSet, False, True)
    End Function
  End Class
End Namespace
