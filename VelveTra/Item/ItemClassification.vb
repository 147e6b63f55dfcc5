Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base
Namespace Item
  ''' <summary>
  ''' Item classifications, using only the main and meta table aliases. Unlike several siblings,
  ''' this one also names a delete-by-ID procedure.
  ''' </summary>
  Public Class ItemClassification
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemClassification"
      TableAlias2 = "ItemClassification_Meta"

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "ItemClassification"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_itemclassification_insert"
      StoredProcUpdate = "p_obj_itemclassification_update"
      StoredProcDelete = "p_obj_itemclassification_delete"
      StoredProcSearch = "p_obj_itemclassification_search"
      StoredProcGetByID = "p_obj_itemclassification_getbyid"
      ' Export and import procedures are not assigned here, so they keep whatever value the base
      ' gives them.
      StoredProcDeleteByID = "p_obj_itemclassification_deletebyid"
    End Sub
  End Class
End Namespace
