' Wraps purchase order receipts as a business object built on BaseBusinessObject. The constructor
' sets the table aliases and stored procedure names that the inherited members work with. The
' other members each build a Database command, add @-parameters, run it and rename the returned
' data set or tables so callers can find them by name. TableAlias1 is instance state shared by all
' members; the four user field overrides switch it to InventoryTransfer for the length of one base
' call and then set it back.
Option Explicit On
Imports System.Data.SqlClient
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Suppliers
    Public Class PurchaseOrderReceipt
        Inherits BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.New(tstrUserName, tstrConnectString)
            'setup our business object specific information

            TableAlias1 = "PurchaseOrderReceipt"
            TableAlias2 = "PurchaseOrderReceipt_Meta"
            TableAlias3 = "PurchaseOrderReceiptItem"
            TableAlias4 = "PurchaseOrderReceiptItem_Meta"
            TableAlias5 = "Addition"
            TableAlias6 = "Addition_Meta"
            TableAliasSearch = "PurchaseOrderReceipt"

            StoredProcInsert = "p_obj_PurchaseOrderReceipt_insert"
            StoredProcUpdate = "p_obj_PurchaseOrderReceipt_update"
            StoredProcDelete = "p_obj_PurchaseOrderReceipt_delete"
            StoredProcSearch = "p_obj_PurchaseOrderReceipt_search"
            StoredProcGetByID = "p_obj_PurchaseOrderReceipt_getbyid"
            StoredProcDeleteByID = "p_obj_purchaseorderreceipt_deletebyid"

        End Sub

#Region "'Business specific methods"


        ''' <summary>
        ''' Loads the receipt through the inherited GetByID, then links its item rows to their
        ''' addition rows. The result must contain PurchaseOrderReceiptItem and Addition tables,
        ''' each with a RelationKey column.
        ''' </summary>
        Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As DataSet

            Dim objDataSet As DataSet
            objDataSet = MyBase.GetByID(tintEntityID, tblnCancelRecentlyUsed, strRunAsUser)

            ' The relation lets callers reach an item's additions with GetChildRows("Addition").
            ' Because Relations.Add creates constraints by default, it throws if item RelationKey
            ' values repeat or if an addition's RelationKey matches no item.
            objDataSet.Relations.Add("Addition", objDataSet.Tables("PurchaseOrderReceiptItem").Columns("RelationKey"), objDataSet.Tables("Addition").Columns("RelationKey"))

            Return objDataSet
        End Function
        ''' <summary>
        ''' Sends the distinct source currencies to p_obj_currencyconversions as XML and returns the
        ''' conversions. The first result table is named CurrencyConversions, so the procedure must
        ''' return at least one result set.
        ''' </summary>
        Public Function GetCurrencies(ByVal dtCurrency As DataTable, ByVal intToCurrencyID As Integer, ByVal dtExchangeRateDate As Date) As DataSet
            'Created method for the sp currencyconversions in Suppliers

            Dim dsTempDS As New DataSet
            ' ToTable with distinct set to True keeps one row per CurrencyID. For example, input
            ' rows with IDs 1, 1 and 2 become two rows, 1 and 2. No other columns are kept.
            dsTempDS.Tables.Add(dtCurrency.DefaultView.ToTable(True, New String() {"CurrencyID"}))
            ' Renaming the table makes each row serialise as a Currency element in the XML that
            ' GetXml builds below.
            dsTempDS.Tables(0).TableName = "Currency"

            Dim objDB As New Database("p_obj_currencyconversions", ConnectString, True)
            objDB.Add("@XML", dsTempDS.GetXml())
            ' The target currency ID is passed under the @ToFacilityID parameter name.
            objDB.Add("@ToFacilityID", intToCurrencyID)
            objDB.Add("@ExchangeRateDate", dtExchangeRateDate)

            Dim ds As DataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            ds.DataSetName = "CurrencyConversions"
            ds.Tables(0).TableName = "CurrencyConversions"

            Return ds
        End Function
        Public Function GetSupplierPOList(ByVal SupplierID As Integer) As DataSet
            'Get the pos for a particular supplier

            Dim objDB As New Database("p_obj_purchaseorder_getpobysupplier", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@SupplierID", SupplierID)

            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = "Purchaseorders"

            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns prefill data for receiving one purchase order. The procedure must return at
        ''' least two result sets: the first becomes the item table and the second the Addition
        ''' table.
        ''' </summary>
        Function PrefillReceipt(ByVal POId As Integer, Optional ByVal FacilityID As Integer = 0) As DataSet
            'Get the particular po for receipt prefill

            Dim objDB As New Database("p_obj_purchaseorder_receipt_prefill", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@id", POId)
            ' A FacilityID of 0 leaves @FacilityID out of the call entirely.
            If FacilityID <> 0 Then
                objDB.Add("@FacilityID", FacilityID)
            End If

            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            ' With TableAlias1 left at PurchaseOrderReceipt, the data set is named
            ' PurchaseOrderReceiptObject.
            objDataSet.DataSetName = TableAlias1 + "Object"
            objDataSet.Tables(0).TableName = "PurchaseOrderReceiptItem"
            objDataSet.Tables(1).TableName = "Addition"

            Return objDataSet
        End Function

        ''' <summary>
        ''' Sends the whole passed data set as XML to the inventory reversal procedure. Any rows the
        ''' procedure returns are ignored.
        ''' </summary>
        Sub ReverseLines(ByVal pobjDataset As DataSet)

            Dim objDB As New Database("p_obj_iteminventory_trans_reverse", ConnectString, True)

            objDB.Add("@username", UserName)
            objDB.Add("@xml", pobjDataset.GetXml())

            objDB.Execute()


        End Sub

        ''' <summary>
        ''' Reads user field data under the InventoryTransfer alias. The Finally block puts
        ''' PurchaseOrderReceipt back even if the base call throws, so later calls again use the
        ''' receipt alias.
        ''' </summary>
        Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet

            TableAlias1 = "InventoryTransfer"
            Try
                Return MyBase.GetUserFieldData(pIntID)
            Finally
                TableAlias1 = "PurchaseOrderReceipt"
            End Try

        End Function

        Public Overrides Function GetUserFields() As DataSet

            TableAlias1 = "InventoryTransfer"
            Try
                Return MyBase.GetUserFields
            Finally
                TableAlias1 = "PurchaseOrderReceipt"
            End Try

        End Function

        ''' <summary>
        ''' The alias must be switched before the base call and reset after it, because TableAlias1
        ''' is the same field every other member of this object reads.
        ''' </summary>
        Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)

            TableAlias1 = "InventoryTransfer"
            MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
            TableAlias1 = "PurchaseOrderReceipt"

        End Sub

        Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)

            TableAlias1 = "InventoryTransfer"
            MyBase.UpdateUserFields(objDataSet)
            TableAlias1 = "PurchaseOrderReceipt"

        End Sub

#End Region

    End Class
End Namespace
