Imports VelveTra.Support

Namespace Customers

    ''' <summary>User fields enabled business class custom template</summary>
    Public Class SalesOrder
        Inherits Base.BaseBusinessObject

        ''' <summary>
        ''' Sets the five table aliases and six stored procedure names that the inherited operations
        ''' run with. TableAlias6 and the export and import procedures are not assigned here, so
        ''' they keep whatever value the base constructor gives them.
        ''' </summary>
        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            MyBase.TableAlias1 = "SalesOrder"
            MyBase.TableAlias2 = "SalesOrder_Meta"
            MyBase.TableAlias3 = "SalesOrderItem"
            MyBase.TableAlias4 = "SalesOrderItem_Meta"
            MyBase.TableAlias5 = "Inventory"
            MyBase.TableAliasSearch = "SalesOrder"
            MyBase.StoredProcInsert = "p_obj_SalesOrder_insert"
            MyBase.StoredProcUpdate = "p_obj_SalesOrder_update"
            MyBase.StoredProcDelete = "p_obj_SalesOrder_delete"
            MyBase.StoredProcSearch = "p_obj_SalesOrder_search"
            MyBase.StoredProcGetByID = "p_obj_SalesOrder_getbyid"
            MyBase.StoredProcDeleteByID = "p_obj_Salesorder_deletebyid"

        End Sub

        ''' <summary> BRM Email Function - Loads all the data required using the data service.</summary>
        ''' <param name="intOrderId">The Sales Order Id to return formatted data for.</param>
        ''' <returns>DataSet</returns>
        Public Function GetEMailDetails(ByVal intOrderId As Integer) As DataSet
            Dim objDatabase As Database
            Dim objDataset As DataSet

            ' Each call builds its own Database object for one procedure, adds the user name
            ' first, then adds the call's own parameters.
            objDatabase = New Database("p_obj_Purchasing_GetEMailDetails", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@SalesOrderID", intOrderId)

            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)
            ' Only the first table is renamed, so callers can find it as EMailDetails; an empty
            ' result makes Tables(0) throw, and any further tables keep their names.
            objDataSet.Tables(0).TableName = "EMailDetails"

            Return objDataSet
        End Function

        ''' <summary>
        ''' Sends the contract ID and returns the procedure's single scalar value as an Integer;
        ''' nothing else is done with the result here.
        ''' </summary>
        Public Function CheckUnprofitableBars(ByVal intContractID As Integer) As Integer
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_sales_order_check_unprofitable_bars", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@ContractID", intContractID)

            ' CType turns a Nothing result into 0, while a DBNull result throws
            ' InvalidCastException.
            Return CType(objDatabase.Execute(Database.ResultType.Scalar, , True), Integer)
        End Function

        Public Function GetSalesOrderLines(ByVal pSalesOrderID As Integer) As DataSet
            Dim objDatabase As Database
            Dim objDataSet As DataSet

            objDatabase = New Database("p_obj_salesorder_getlines", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@SalesOrderID", pSalesOrderID)

            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)
            ' Named by position: order lines first, their metadata second.
            objDataSet.Tables(0).TableName = "SalesOrderItem"
            ' The result must hold at least two tables; with fewer, Tables(1) throws.
            objDataSet.Tables(1).TableName = "SalesOrderItem_Meta"

            ' objDataset is the same variable as objDataSet, since Visual Basic names ignore case.
            Return objDataset
        End Function

    End Class

End Namespace
