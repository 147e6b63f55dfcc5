Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Declared in VelveTra.Item despite its folder, so callers refer to it as VelveTra.Item.Region.
  ''' Sets the full set of procedures, including import, export and delete-by-ID.
  ''' </summary>
  Public Class Region
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "Region"
      TableAlias2 = "Region_Meta"

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "Region"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_Region_insert"
      StoredProcUpdate = "p_obj_Region_update"
      StoredProcDelete = "p_obj_Region_delete"
      StoredProcSearch = "p_obj_Region_search"
      StoredProcGetByID = "p_obj_Region_getbyid"
      StoredProcImport = "p_obj_Region_import"
      StoredProcExport = "p_obj_Region_export"
      StoredProcDeleteByID = "p_obj_region_deletebyid"


    End Sub
  End Class
End Namespace
