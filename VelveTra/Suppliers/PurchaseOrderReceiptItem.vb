' Wraps single purchase order receipt lines. The constructor registers only the item table and its
' meta table, plus the item stored procedures. The methods prefill a line from an order line and
' search order lines that can still be received, each through a stored procedure whose data set
' comes back renamed.
Option Explicit On
Imports System.Data.SqlClient
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Suppliers
    Public Class PurchaseOrderReceiptItem
        Inherits BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.New(tstrUserName, tstrConnectString)
            'setup our business object specific information

            TableAlias1 = "PurchaseOrderReceiptItem"
            TableAlias2 = "PurchaseOrderReceiptItem_Meta"
            TableAlias3 = ""
            TableAlias4 = ""
            TableAlias5 = ""
            TableAlias6 = ""
            TableAlias7 = ""
            TableAlias8 = ""
            TableAlias9 = ""
            TableAlias10 = ""
            TableAliasSearch = ""

            StoredProcInsert = "p_obj_purchaseorderreceiptitem_insert"
            StoredProcUpdate = "p_obj_purchaseorderreceiptitem_update"
            StoredProcDelete = "p_obj_purchaseorderreceiptitem_delete"
            StoredProcSearch = ""
            StoredProcGetByID = "p_obj_purchaseorderreceiptitem_getbyid"

        End Sub

#Region "Business specific methods"

        ''' <summary>
        ''' Prefills a receipt line from purchase order line tintOrderLineID, then passes the data
        ''' set through the inherited RenameDataTables. The dummy argument and
        ''' tblnCancelRecentlyUsed are never read.
        ''' </summary>
        Function GetByID(ByVal tintOrderLineID As Integer, ByVal dummy As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False) As DataSet

            Dim objDataSet As DataSet

            Dim objDB As New Database("p_obj_purchaseorderreceipt_prefillfromorder", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@PurchaseOrderItemID", tintOrderLineID)

            objDataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            ' Gives the data set the name PurchaseOrderReceiptItemObject.
            objDataSet.DataSetName = TableAlias1 + "Object"

            RenameDataTables(objDataSet)

            Return objDataSet

        End Function
        Function SearchReceiptitems(ByVal rows As Integer, ByVal supplierID As Integer, ByVal Ordername As String, ByVal OrderID As Integer, ByVal itemID As Integer, ByVal OrderDesc As String, ByVal Supplierref As String, ByVal fromdate As Date, ByVal todate As Date, ByVal orderitemname As String, ByVal OrderItemDesc As String, ByVal SectionType As Integer, ByVal SectionSize As String, Optional ByVal FacilityID As Integer = 0, Optional ByVal ReceiptDate As Object = Nothing) As DataSet

            'Added the additional parameter FromDate and ReceiptDate
            'Added the Facility ID and Receipt date in the where condition

            'Code Begin
            If rows = 0 Then
                rows = 1000
            End If

            ' A supplierID of 0 returns Nothing without querying, so callers must check for
            ' Nothing before using the result.
            If supplierID = 0 Then
                Return Nothing
            End If

            Dim objDataSet As DataSet

            Dim objDB As New Database("p_obj_purchaseorderitem_receiving_search", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@id", supplierID)
            objDB.Add("@name", Ordername)
            objDB.Add("@p1", OrderID)
            objDB.Add("@p2", itemID)
            objDB.Add("@p3", OrderDesc)
            objDB.Add("@p4", Supplierref)
            objDB.Add("@p5", fromdate)
            objDB.Add("@p6", todate)
            objDB.Add("@p7", orderitemname)
            objDB.Add("@p8", OrderItemDesc)
            objDB.Add("@p9", SectionType)
            objDB.Add("@p10", SectionSize)
            ' FacilityID is sent only when it is positive, so 0 or a negative value omits @p11.
            If FacilityID > 0 Then
                objDB.Add("@p11", FacilityID)
            End If
            ' ReceiptDate is sent only when it holds a boxed DateTime. Nothing, or a string such
            ' as a typed date, leaves @p12 out.
            If ReceiptDate IsNot Nothing AndAlso ReceiptDate.GetType Is GetType(DateTime) Then
                objDB.Add("@p12", ReceiptDate)
            End If
            objDataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = "PurchaseordersItems"

            Return objDataSet
            'Code End

        End Function

        ''' <summary>
        ''' Lists a supplier's receivable purchase orders using the same procedure as
        ''' PurchaseOrderReceipt.GetSupplierPOList, but with an optional facility filter and a
        ''' different data set name.
        ''' </summary>
        Public Function SearchReceivabletitems(ByVal supplierID As Integer, Optional ByVal facilityID As Integer = 0) As DataSet
            'Modified method for Split Qty Support

            'Code Begin
            If supplierID = 0 Then
                Return Nothing
            End If

            Dim objDataSet As DataSet

            Dim objDB As New Database("p_obj_purchaseorder_getpobysupplier", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@SupplierID", supplierID)

            ' Unlike SearchReceiptitems, any nonzero facility ID is sent here, including negative
            ' values.
            If facilityID <> 0 Then
                objDB.Add("@FacilityID", facilityID)
            End If

            objDataSet = CType(objDB.Execute(Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = "PurchaseordersItems"

            Return objDataSet
            'Code End

        End Function
#End Region

    End Class
End Namespace
