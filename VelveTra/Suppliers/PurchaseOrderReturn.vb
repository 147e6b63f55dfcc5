' Wraps purchase order returns. The constructor registers the return and return item tables and
' the return stored procedures. AddReturnLine adds one inventory line to an existing return
' through a stored procedure. The user field overrides temporarily point TableAlias1 at
' InventoryTransfer and then restore it to PurchaseOrderReturn.
Option Explicit On
Imports System.Data.SqlClient
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Suppliers
    Public Class PurchaseOrderReturn
        Inherits BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

            MyBase.New(tstrUserName, tstrConnectString)
            'setup our business object specific information

            TableAlias1 = "PurchaseOrderReturn"
            TableAlias2 = "PurchaseOrderReturn_Meta"
            TableAlias3 = "PurchaseOrderReturnItem"
            TableAlias4 = "PurchaseOrderReturnItem_Meta"
            TableAliasSearch = "PurchaseOrderReturn"

            StoredProcInsert = "p_obj_PurchaseOrderReturn_insert"
            StoredProcUpdate = "p_obj_PurchaseOrderReturn_update"
            StoredProcDelete = "p_obj_PurchaseOrderReturn_delete"
            StoredProcSearch = "p_obj_PurchaseOrderReturn_search"
            StoredProcGetByID = "p_obj_PurchaseOrderReturn_getbyid"
            StoredProcDeleteByID = "p_obj_purchaseorderreturn_deletebyid"

        End Sub


#Region "'Business specific methods"

        ''' <summary>
        ''' Adds pdblQuantity of inventory record pintInventoryID to return pintReturnTransactionID.
        ''' The data set the procedure returns is discarded.
        ''' </summary>
        Sub AddReturnLine(ByVal pintReturnTransactionID As Integer, ByVal pintInventoryID As Integer, ByVal pdblQuantity As Double)

            Dim objDB As New Database("p_obj_purchaseorderreturn_item_add", ConnectString, True)
            objDB.Add("@username", UserName)
            objDB.Add("@ID", pintReturnTransactionID)
            objDB.Add("@InventoryID", pintInventoryID)
            objDB.Add("@Quantity", pdblQuantity)

            objDB.Execute(Database.ResultType.DataSet, False, True)

        End Sub

        ''' <summary>
        ''' The Finally block restores the return alias even when the base call throws.
        ''' </summary>
        Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet

            TableAlias1 = "InventoryTransfer"
            Try
                Return MyBase.GetUserFieldData(pIntID)
            Finally
                TableAlias1 = "PurchaseOrderReturn"
            End Try

        End Function

        Public Overrides Function GetUserFields() As DataSet

            TableAlias1 = "InventoryTransfer"
            Try
                Return MyBase.GetUserFields
            Finally
                TableAlias1 = "PurchaseOrderReturn"
            End Try

        End Function

        ''' <summary>
        ''' TableAlias1 is shared instance state, so it is switched only around the base call and
        ''' reset straight after it.
        ''' </summary>
        Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)

            TableAlias1 = "InventoryTransfer"
            MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
            TableAlias1 = "PurchaseOrderReturn"

        End Sub

        Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)

            TableAlias1 = "InventoryTransfer"
            MyBase.UpdateUserFields(objDataSet)
            TableAlias1 = "PurchaseOrderReturn"

        End Sub


#End Region

    End Class
End Namespace
