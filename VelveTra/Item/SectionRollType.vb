Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Section roll types, limited to update and get-by-ID. Insert, delete, search, delete-by-ID,
  ''' export and import names are all blank.
  ''' </summary>
  Public Class SectionRollType
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "SectionRollType"
      TableAlias2 = "SectionRollType_Meta"

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "SectionRollType"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = ""
      StoredProcUpdate = "p_obj_sectionrolltype_update"
      StoredProcDelete = ""
      StoredProcSearch = ""
      StoredProcGetByID = "p_obj_sectionrolltype_getbyid"
      StoredProcDeleteByID = ""
      StoredProcExport = ""
      StoredProcImport = ""
    End Sub
  End Class
End Namespace
