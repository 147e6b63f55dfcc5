Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Price units with the full set of procedures, including delete-by-ID, export and import. Only
  ''' the first two table aliases carry names; the third and fourth are blank.
  ''' </summary>
  Public Class ItemPriceUnit
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.New(tstrUserName, tstrConnectString)
            'Set the Table Aliases for the object
            TableAlias1 = "ItemPriceUnit"
            TableAlias2 = "ItemPriceUnit_Meta"
            TableAlias3 = ""
            TableAlias4 = ""


            'Set the alias of the table data will be returned from
            'when doing a generic search on the object.
            TableAliasSearch = "ItemPriceUnit"

            'Set the names of the different stored procedures
            'REQUIRED FOR ALL OBJECTS!!!
            StoredProcInsert = "p_obj_ItemPriceUnit_insert"
            StoredProcUpdate = "p_obj_ItemPriceUnit_update"
            StoredProcDelete = "p_obj_ItemPriceUnit_delete"
            StoredProcSearch = "p_obj_itempriceunit_search"
            StoredProcGetByID = "p_obj_ItemPriceUnit_getbyid"
            StoredProcDeleteByID = "p_obj_ItemPriceUnit_deletebyid"
            StoredProcExport = "p_obj_ItemPriceUnit_Export"
            StoredProcImport = "p_obj_ItemPriceUnit_Import"
        End Sub

    End Class
End Namespace
