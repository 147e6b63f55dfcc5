Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Section sizes with insert, update, delete, search and get-by-ID. Delete-by-ID, export and
  ''' import are not assigned here.
  ''' </summary>
  Public Class SectionSize
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "SectionSize"
      TableAlias2 = "SectionSize_Meta"

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "SectionSize"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_SectionSize_insert"
      StoredProcUpdate = "p_obj_SectionSize_update"
      StoredProcDelete = "p_obj_SectionSize_delete"
      StoredProcSearch = "p_obj_SectionSize_search"
      StoredProcGetByID = "p_obj_SectionSize_getbyid"

    End Sub

  End Class
End Namespace
