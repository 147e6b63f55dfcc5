' Manages purchase orders through stored procedures. The constructor maps six tables covering the
' order, its items and its additions, each with a metadata table. Two lookup functions fetch the
' contract orders for a supplier and the e-mail details for an order, and each renames its first
' result table before returning the whole dataset.
Imports System
Imports VelveTra.Support

Namespace Suppliers
''' <summary>
''' Represents the PurchaseOrder table in the database.
''' </summary>
Public Class PurchaseOrder
    Inherits VelveTra.Base.BaseBusinessObject
#Region " Declarations "
#End Region
#Region " New "
    ''' <summary>
    ''' Creates a new instance of the PurchaseOrder class.
    ''' </summary>
    ''' <param name="tstrUserName">The name of the currently logged in user.</param>
    ''' <param name="tstrConnectString">The ConnectionString to access SQL server with.</param>
    ''' <remarks></remarks>
    Public Sub New( _
     ByVal tstrUserName As String, _
      ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)




        Me.TableAlias1 = "PurchaseOrder"
        Me.TableAlias2 = "PurchaseOrder_Meta"
        Me.TableAlias3 = "PurchaseOrderItem"
        Me.TableAlias4 = "PurchaseOrderItem_Meta"
        Me.TableAlias5 = "Addition"
        Me.TableAlias6 = "Addition_Meta"
        Me.TableAliasSearch = "PurchaseOrder"

        Me.StoredProcInsert = "p_obj_PurchaseOrder_insert"
        Me.StoredProcUpdate = "p_obj_PurchaseOrder_update"
        Me.StoredProcDelete = "p_obj_PurchaseOrder_delete"
        Me.StoredProcSearch = "p_obj_PurchaseOrder_search"
        Me.StoredProcGetByID = "p_obj_PurchaseOrder_getbyid"

        Me.StoredProcDeleteByID = "p_obj_purchaseorder_deletebyid"
    End Sub
#End Region

    ''' <summary>
    ''' Returns the orders for one supplier and contract. The first result table is renamed
    ''' ContractOrders, so the procedure must return at least one table or the rename fails.
    ''' </summary>
    Public Function GetContractOrders(ByVal pSupplierID As Integer, ByVal pContractID As Integer) As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_purchaseorder_getcontractorders", Me.ConnectString, True)
        Dim lobjDataset As DataSet

        lobjDatabase.Add("@UserName", Me.UserName)
        lobjDatabase.Add("@SupplierID", pSupplierID)
        lobjDatabase.Add("@ContractID", pContractID)
        lobjDataset = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        lobjDataset.Tables(0).TableName = "ContractOrders"
        Return lobjDataset
    End Function

    ''' <summary>
    ''' Follows the same pattern keyed on a single order ID and renames the first table
    ''' EMailDetails.
    ''' </summary>
    Public Function GetEMailDetails(ByVal intOrderId As Integer) As DataSet
        Dim lobjDatabase As New Support.Database("p_obj_Purchasing_GetEMailDetails", Me.ConnectString, True)
        Dim lobjDataset As DataSet

        lobjDatabase.Add("@UserName", Me.UserName)
        lobjDatabase.Add("@PurchaseOrderID", intOrderId)
        lobjDataset = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        lobjDataset.Tables(0).TableName = "EMailDetails"
        Return lobjDataset
    End Function

End Class
End Namespace
