Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Item finish, limited to update and get-by-ID. Insert, delete, search, delete-by-ID, export and
  ''' import procedure names are all left blank.
  ''' </summary>
  Public Class ItemFinish
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemFinish"
      TableAlias2 = "ItemFinish_Meta"

      TableAlias3 = ""
      TableAlias4 = ""
      TableAlias5 = ""
      TableAlias6 = ""
      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "Item"

      'Set the names of the different stored procedures
      StoredProcInsert = ""
      StoredProcUpdate = "p_obj_item_finish_update"
      StoredProcDelete = ""
      StoredProcSearch = ""
      StoredProcGetByID = "p_obj_item_finish_getbyid"
      StoredProcDeleteByID = ""
      StoredProcExport = ""
      StoredProcImport = ""


    End Sub
  End Class
End Namespace
