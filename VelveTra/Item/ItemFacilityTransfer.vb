' Maps facility transfers onto the shared business-object base as a header, transfer lines and
' Addition tables, using facility-specific insert, update, delete and get procedures but the plain
' transfer search procedure. User-field calls borrow the InventoryTransfer alias and then restore
' ItemInventoryTransfer. GetCurrencies builds an XML list of distinct currencies and asks the
' database for conversion rates to a target currency for a given date.
Option Strict Off
Option Explicit On

Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  Public Class ItemFacilityTransfer
    Inherits BaseBusinessObject

    Private Const BUSINESSOBJECTNAME As String = "FacilityTransfer"

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "ItemInventoryTransfer"
      TableAlias2 = "ItemInventoryTransfer_Meta"
      TableAlias3 = "ItemInventoryTransferLine"
      TableAlias4 = "ItemInventoryTransferLine_Meta"
      TableAlias5 = "Addition"
      TableAlias6 = "Addition_Meta"

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = "ItemInventoryTransfer"

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_ItemInventoryFacilityTransfer_insert"
      StoredProcUpdate = "p_obj_ItemInventoryFacilityTransfer_update"
      StoredProcDelete = "p_obj_iteminventoryfacilitytransfer_delete"
      ' Search shares its procedure with ItemTransfer, unlike the other procedures set here.
      StoredProcSearch = "p_obj_iteminventorytransfer_search"
      StoredProcGetByID = "p_obj_ItemInventoryfacilitytransfer_getbyid"
      StoredProcDeleteByID = "p_obj_iteminventoryfacilitytransfer_deletebyid"
    End Sub

    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFieldData = MyBase.GetUserFieldData(pIntID)
      TableAlias1 = "ItemInventoryTransfer"
    End Function
    Public Overrides Function GetUserFields() As DataSet
      TableAlias1 = "InventoryTransfer"
      GetUserFields = MyBase.GetUserFields
      TableAlias1 = "ItemInventoryTransfer"
    End Function
    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
      TableAlias1 = "ItemInventoryTransfer"
    End Sub
    Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)
      TableAlias1 = "InventoryTransfer"
      MyBase.UpdateUserFields(objDataSet)
      TableAlias1 = "ItemInventoryTransfer"
    End Sub

    Public Overrides ReadOnly Property GetBusinessObjectName() As String
      Get
        Return BUSINESSOBJECTNAME
      End Get
    End Property

    Public Function GetCurrencies(ByVal dtCurrency As DataTable, ByVal intToCurrencyID As Integer, ByVal dtExchangeRateDate As DateTime) As DataSet
      Dim ds As New DataSet
      ' ToTable(True, ...) keeps only the CurrencyID column and drops duplicate values, so rows
      ' with IDs 3, 3 and 7 give a two-row table. Renaming it Currency sets the element name that
      ' each row gets in the XML sent below.
      ds.Tables.Add(dtCurrency.DefaultView.ToTable(True, New String() {"CurrencyID"}))
      ds.Tables(0).TableName = "Currency"

      Dim db As New Database("p_obj_currencyconversions", ConnectString, True)
      db.Add("@XML", ds.GetXml())
      ' The target currency ID is sent under the @ToFacilityID parameter name.
      db.Add("@ToFacilityID", intToCurrencyID)
      db.Add("@ExchangeRateDate", dtExchangeRateDate)
      Dim dsRT As DataSet = db.Execute(Database.ResultType.DataSet, False, True)
      dsRT.DataSetName = "CurrencyConversions"
      ' Only the first result table is renamed, so a result with no tables fails here with an
      ' index error.
      dsRT.Tables(0).TableName = "CurrencyConversions"
      Return dsRT
    End Function
  End Class
End Namespace
