Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base
Namespace Item
  ''' <summary>
  ''' Location rules and their rule items, plus a search over sections or items.
  ''' </summary>
  Public Class ItemLocationRule
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemLocationRule"
      TableAlias2 = "ItemLocationRule_Meta"
      TableAlias3 = "ItemLocationRuleItem"
      TableAlias4 = "ItemLocationRuleItem_Meta"
      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "ItemLocation"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_itemlocationrule_insert"
      StoredProcUpdate = "p_obj_itemlocationrule_update"
      StoredProcDelete = "p_obj_itemlocationrule_delete"
      StoredProcSearch = "p_obj_itemlocationrule_search"
      StoredProcGetByID = "p_obj_itemlocationrule_getbyid"
      StoredProcExport = "p_obj_itemlocationrule_export"
      StoredProcImport = "p_obj_itemlocationnrule_import"
      StoredProcDeleteByID = "p_obj_itemlocationrule_deletebyid"
    End Sub

    Public Function SearchSectionsandItems(ByVal rows As Integer, ByVal pSearchType As Integer, ByVal pintItemId As Integer, ByVal pintsectiontypeid As Integer, ByVal pstrsectionsize As String) As DataSet

      Dim objDatabase As New VelveTra.Support.Database("p_obj_itemlocationrule_SectionsorItems_search", ConnectString, True)

      objDatabase.Add("@username", UserName)
      objDatabase.Add("@rows", rows)
      ' Parameter mapping: pintItemId to @id, pSearchType to @p1, section type to @p2, section
      ' size to @p3. The argument order does not match the parameter order.
      objDatabase.Add("@id", pintItemId)
      objDatabase.Add("@p1", pSearchType)
      objDatabase.Add("@p2", pintsectiontypeid)
      objDatabase.Add("@p3", pstrsectionsize)
      Dim objDataSet As DataSet = objDatabase.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)

      ' Only the DataSet is named; table names stay as the procedure returns them.
      objDataSet.DataSetName = "ItemLocationInventory"

      Return objDataSet

    End Function
  End Class
End Namespace
