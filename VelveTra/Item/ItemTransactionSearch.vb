Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Search-oriented object. Only search, get-by-ID and delete-by-ID procedures are named; the
  ''' other procedure properties keep whatever the base sets.
  ''' </summary>
  Public Class ItemTransactionSearch
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)
            'Set the Table Aliases for the object
            TableAlias1 = "InventoryTransaction"
            TableAlias2 = "InventoryTransaction_Meta"


            'Set the alias of the table data will be returned from
            'when doing a generic search on the object.
            TableAliasSearch = "InventoryTransactionSearch"

            'Set the names of the different stored procedures
            'REQUIRED FOR ALL OBJECTS!!!

            StoredProcDeleteByID = "p_obj_iteminventorytransaction_deletebyid"
            StoredProcSearch = "p_obj_iteminventorytrans_search"

            StoredProcGetByID = "p_obj_iteminventorytransaction_getbyid"
        End Sub
    End Class
End Namespace
