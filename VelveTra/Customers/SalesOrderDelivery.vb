' Sales order delivery business object. Creating a delivery is configured to run a sales order
' procedure, and extra methods allocate inventory, deliver and invoice in one call, build invoice
' XML, adjust quantities and add or remove inventory lines. DataSet inputs are passed as XML, and
' the two line readers rename their result sets by position. The four user-field overrides switch
' TableAlias1 to InventoryTransfer around the base call and then set it back. The base user-field
' code therefore sees that alias, while the rest of the object keeps SalesOrderDelivery.
Imports VelveTra.Support

Namespace Customers

    ''' <summary>User fields enabled business class custom template</summary>
    Public Class SalesOrderDelivery
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            MyBase.TableAlias1 = "SalesOrderDelivery"
            MyBase.TableAlias2 = "SalesOrderDelivery_Meta"
            MyBase.TableAlias3 = ""
            MyBase.TableAlias4 = ""
            MyBase.TableAliasSearch = "SalesOrderDelivery"
            ' As in SalesInvoice, insert is mapped to a procedure on the parent document: the
            ' sales order's create-delivery procedure.
            MyBase.StoredProcInsert = "p_obj_salesorder_createdelivery"
            MyBase.StoredProcUpdate = "p_obj_SalesOrderDelivery_update"
            MyBase.StoredProcDelete = "p_obj_SalesOrderDelivery_delete"
            MyBase.StoredProcSearch = "p_obj_SalesOrderDelivery_search"
            MyBase.StoredProcGetByID = "p_obj_salesorderdelivery_getbyid"
            MyBase.StoredProcDeleteByID = "p_obj_SalesOrderDelivery_deletebyid"

        End Sub

        Public Sub AutomaticallyAllocateInventory(ByVal pID As Integer, ByVal pDataset As DataSet)
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_salesorderdelivery_automatic_inventory_allocation", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@XML", pDataset.GetXml)
            objDatabase.Add("@ID", pID)

            ' The scalar result is ignored, so the caller gets no report of what was allocated.
            objDatabase.Execute(Database.ResultType.Scalar, , True)
        End Sub

        Public Function DeliverAndInvoice(ByVal pDataSet As DataSet) As DataSet
            Dim objDatabase As Database
            Dim objData As DataSet

            objDatabase = New Database("p_obj_salesorder_deliver_and_invoice", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@XML", pDataSet.GetXml)

            ' The first result set is always renamed. A second table is renamed to SalesInvoice
            ' only when one is returned, so callers need to check for it before use.
            objData = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objData.Tables(0).TableName = "SalesOrderDelivery"
            If objData.Tables.Count > 1 Then objData.Tables(1).TableName = "SalesInvoice"

            Return objData
        End Function

        Function CreateInvoiceXML(ByVal pDataSet As DataSet) As DataSet
            Dim lobjDatabase As Database

            lobjDatabase = New Database("p_obj_salesorderdelivery_createinvoicexml", MyBase.ConnectString, True)
            lobjDatabase.Add("@UserName", MyBase.UserName)
            lobjDatabase.Add("@XML", pDataSet.GetXml)

            ' Returns the procedure's result sets without renaming them.
            Return CType(lobjDatabase.Execute(Database.ResultType.DataSet, , True), DataSet)
        End Function

        Public Sub UpdateQtyToDeliverToZero(ByVal pSalesOrderItemID As Integer, ByVal pTransactionID As Integer)
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_salesorderitem_update_qty_to_deliver_to_zero", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@SalesOrderItemID", pSalesOrderItemID)
            objDatabase.Add("@TransactionID", pTransactionID)
            ' Executed with the wrapper's default arguments, and no result is read.
            objDatabase.Execute()
        End Sub

        Public Sub UpdateQty(ByVal pDataSet As DataSet, ByVal pTransactionID As Integer)
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_salesorderitem_update_quantity", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@XML", pDataSet.GetXml)
            objDatabase.Add("@TransactionID", pTransactionID)

            ' Runs as a DataSet call, but the returned set is dropped.
            objDatabase.Execute(Database.ResultType.DataSet, , True)
        End Sub

        Function AddToInventory(ByVal pSalesOrderDeliveryID As Integer, ByVal pSalesOrderItemID As Integer, ByVal pItemInventoryID As Integer, ByVal pQuantity As Double) As Integer
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_salesorderdelivery_add_inventoryline", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.add("@SalesOrderDeliveryID", pSalesOrderDeliveryID)
            objDatabase.add("@SalesOrderItemID", pSalesOrderItemID)
            objDatabase.add("@ItemInventoryID", pItemInventoryID)
            objDatabase.add("@Quantity", pQuantity)

            ' The scalar result is converted with CType. A Nothing result becomes 0, and a value
            ' that cannot convert to Integer makes CType throw.
            Return CType(objDatabase.Execute(Database.ResultType.Scalar, , True), Integer)
        End Function

        Sub DeleteFromInventory(ByVal pTransactionLineID As Integer)
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_salesorderdelivery_delete_inventoryline", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.add("@ID", pTransactionLineID)
            ' Executed with default arguments; no result is read.
            objDatabase.Execute()
        End Sub


        Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As System.Data.DataSet
            ' TableAlias1 is swapped only for the base call, and the restore hard-codes
            ' SalesOrderDelivery to match the constructor. If the base call throws, the restore is
            ' skipped and the alias stays InventoryTransfer for later calls on this instance.
            TableAlias1 = "InventoryTransfer"
            ' Assigning to the function name sets the return value, and the restore line still
            ' runs before the function returns.
            GetUserFieldData = MyBase.GetUserFieldData(pIntID)
            TableAlias1 = "SalesOrderDelivery"
        End Function

        Public Overrides Function GetUserFields() As System.Data.DataSet
            ' Same alias swap and restore as GetUserFieldData.
            TableAlias1 = "InventoryTransfer"
            GetUserFields = MyBase.GetUserFields()
            TableAlias1 = "SalesOrderDelivery"
        End Function

        Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As System.Data.DataSet)
            ' Same alias swap and restore as GetUserFieldData.
            TableAlias1 = "InventoryTransfer"
            MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
            TableAlias1 = "SalesOrderDelivery"
        End Sub


        Public Overrides Sub UpdateUserFields(ByVal objDataSet As System.Data.DataSet)
            ' Same alias swap and restore as GetUserFieldData.
            TableAlias1 = "InventoryTransfer"
            MyBase.UpdateUserFields(objDataSet)
            TableAlias1 = "SalesOrderDelivery"
        End Sub

        Public Function GetSalesOrderDeliveryLines(ByVal pSalesOrderDeliveryID As Integer) As DataSet
            Dim objDatabase As Database
            Dim objDataSet As DataSet

            objDatabase = New Database("p_obj_salesorderdelivery_getlines", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@ID", pSalesOrderDeliveryID)

            ' Two result sets are expected, renamed by position to SalesOrderItem and Inventory.
            ' Fewer make Tables(1) throw.
            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objDataSet.Tables(0).TableName = "SalesOrderItem"
            objDataSet.Tables(1).TableName = "Inventory"

            Return objDataSet
        End Function

        'Danger this sub uses undelivered only=1 for use when new lines are being added.
        Public Function GetSalesOrderLines(ByVal pSalesOrderID As Integer) As DataSet
            Dim objDatabase As Database
            Dim objDataSet As DataSet

            objDatabase = New Database("p_obj_salesorder_getlines", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@SalesOrderID", pSalesOrderID)
            ' Unlike GetSalesOrderDeliveryLines, this read is keyed by sales order ID. Its second
            ' table is named as the item metadata rather than inventory.
            objDatabase.Add("@UndeliveredOnly", 1)

            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objDataSet.Tables(0).TableName = "SalesOrderItem"
            objDataSet.Tables(1).TableName = "SalesOrderItem_Meta"

            Return objDataSet
        End Function

    End Class

End Namespace
