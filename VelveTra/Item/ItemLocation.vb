Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Item location plus its address tables. Adds a lighter get, rule retrieval, a keyed list and
  ''' save-as-new.
  ''' </summary>
  Public Class ItemLocation
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemLocation"
      TableAlias2 = "ItemLocation_Meta"
      TableAlias3 = "Address"
      TableAlias4 = "Address_Meta"

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "ItemLocation"
      'Set the names of the different stored procedures

      StoredProcInsert = "p_obj_ItemLocation_insert"
      StoredProcUpdate = "p_obj_ItemLocation_update"
      StoredProcDelete = "p_obj_ItemLocation_delete"
      StoredProcSearch = "p_obj_ItemLocation_search"
      StoredProcGetByID = "p_obj_ItemLocation_getbyid"
      StoredProcDeleteByID = "p_obj_itemlocation_deletebyid"
    End Sub


    Public Function GetByIDLight(ByVal pintItemID As Integer) As DataSet
      'We need to define a new database object to execute out query.  To do
      'this, specify the stored procedure we are going to call and the
      'connect string
      Dim objDatabase As New Database("p_sup_itemlocation_getbyid", ConnectString, True)
      'Setup the parameter values that will get passed in to the stored procedure
      'These parameters are pulled from the passed in arguments above.
      objDatabase.Add("@id", pintItemID)
      'Now that the parameters are added execute the stored procedure.  Points
      'to note: we are getting the result back in a dataset so the ResultType needs
      'to be set to DataSet.  We are not using a transaction, therefore the Boolean
      'value needs to be set to False.
      Dim objDataSet As DataSet = objDatabase.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
      objDataSet.Tables(0).TableName = "ItemLocation"
      Return objDataSet
    End Function

    ''' <summary>
    ''' Returns the location's rules with both the DataSet and its first table named
    ''' ItemLocationRule. At least one result set is required.
    ''' </summary>
    Public Function GetRules(ByVal itemLocationID As Integer) As DataSet
      Dim objDatabase As New VelveTra.Support.Database("p_obj_itemlocation_getrules", ConnectString, True)

      objDatabase.Add("@username", UserName)
      objDatabase.Add("@id", itemLocationID)

      Dim objDataSet As DataSet = objDatabase.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)

      objDataSet.DataSetName = "ItemLocationRule"
      objDataSet.Tables(0).TableName = "ItemLocationRule"

      Return objDataSet
    End Function

    Public Function GetLocationList(Optional ByVal pintLocationTypeID As Integer = 0) As DataSet
      Dim objDatabase As New Database("p_obj_itemlocation_list", ConnectString, True)

      objDatabase.Add("@username", UserName)
      objDatabase.Add("@LocationTypeID", pintLocationTypeID)

      Dim objDataSet As DataSet = objDatabase.Execute(Database.ResultType.DataSet, False, True)

      ' Callers always get a DataSet back; when no result set comes back, it has no tables.
      If objDataSet.Tables.Count > 0 Then
        ' Keying on ItemLocationID lets callers use Rows.Find. Setting the key throws if that
        ' column is missing or its values repeat or are null.
        Dim pk(0) As DataColumn
        pk(0) = objDataSet.Tables(0).Columns("ItemLocationID")
        objDataSet.Tables(0).PrimaryKey = pk
        Return objDataSet
      Else
        objDataSet = New DataSet
        Return objDataSet
      End If
    End Function

    Public Function SaveAsNew(ByVal pobjDataSet As DataSet) As Integer
      Dim objDatabase As New VelveTra.Support.Database("p_obj_itemlocation_save_as_new", ConnectString, True)

      objDatabase.Add("@username", UserName)
      objDatabase.Add("@XML", pobjDataSet.GetXml())

      ' The scalar is converted implicitly to Integer, so a DBNull or non-numeric result throws.
      Return objDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
    End Function

  End Class
End Namespace
