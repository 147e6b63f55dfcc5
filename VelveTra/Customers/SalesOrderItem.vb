Imports System.Web
Imports VelveTra.Support

Namespace Customers

    ''' <summary>User fields enabled business class custom template</summary>
    Public Class SalesOrderItem
        Inherits Base.BaseBusinessObject

        ''' <summary>
        ''' Only the item and item metadata aliases and the insert, update, delete, get and
        ''' delete-by-ID procedures are named. The other eight aliases, the search alias and the
        ''' search procedure are set to empty strings, and no export or import procedure is set.
        ''' </summary>
        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            MyBase.TableAlias1 = "SalesOrderItem"
            MyBase.TableAlias2 = "SalesOrderItem_Meta"
            MyBase.TableAlias3 = ""
            MyBase.TableAlias4 = ""
            MyBase.TableAlias5 = ""
            MyBase.TableAlias6 = ""
            MyBase.TableAlias7 = ""
            MyBase.TableAlias8 = ""
            MyBase.TableAlias9 = ""
            MyBase.TableAlias10 = ""
            MyBase.TableAliasSearch = ""
            MyBase.StoredProcInsert = "p_obj_salesorderitem_insert"
            MyBase.StoredProcUpdate = "p_obj_salesorderitem_update"
            MyBase.StoredProcDelete = "p_obj_salesorderitem_delete"
            MyBase.StoredProcSearch = ""
            MyBase.StoredProcGetByID = "p_obj_salesorderitem_getbyid"
            MyBase.StoredProcDeleteByID = "p_obj_salesorderitem_deletebyid"

        End Sub

        ''' <summary>
        ''' The exchange rate is passed to the procedure as given; no conversion happens here.
        ''' </summary>
        Public Overridable Function GetItemCustomer(ByVal tintItemID As Integer, ByVal tintCustomerID As Integer, ByVal pExchangeRate As Double) As DataSet

            Dim objData As DataSet

            ' Parameter names are written in lower case here (@username, @id) and passed exactly
            ' as written; the exchange rate goes along with the item and customer IDs.
            Dim objDatabase As Database = New Database("p_obj_salesorder_getitemcustomer", MyBase.ConnectString, True)
            objDatabase.Add("@username", MyBase.UserName)
            objDatabase.Add("@id", tintItemID)
            objDatabase.Add("@CustomerID", tintCustomerID)
            objDatabase.Add("@ExchangeRate", pExchangeRate)

            objData = objDatabase.Execute(Database.ResultType.DataSet, , True)
            ' Only the first table is renamed; any further tables keep their names from the call.
            objData.DataSetName = "ItemCustomerObject"
            ' Setting DataSetName makes GetXml on the result use ItemCustomerObject as its root
            ' element, with the first table's rows as ItemCustomer elements; an empty result makes
            ' Tables(0) throw.
            objData.Tables(0).TableName = "ItemCustomer"

            Return objData

        End Function

        ''' <summary>
        ''' Fetches milestones by contract ID alone; nothing from this item object other than the
        ''' user name and connection string is used.
        ''' </summary>
        Public Function GetContractMilestones(ByVal pContractID As Integer) As DataSet
            Dim objDatabase As Database

            objDatabase = New Database("p_obj_contract_select_milestone", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@ContractID", pContractID)

            ' Returned unchanged; no tables are renamed.
            Return CType(objDatabase.Execute(Database.ResultType.DataSet, , True), DataSet)
        End Function

        Public Function InsertContractMilestoneSchedule(ByVal pSalesOrderID As Integer, ByVal pContractInvoiceScheduleID As Integer, ByVal pActualUnitPrice As Double) As Integer
            Dim lobjDatabase As Database

            lobjDatabase = New Database("p_obj_sales_order_item_contract_invoice_schedule", MyBase.ConnectString, True)
            lobjDatabase.Add("@username", MyBase.UserName)
            lobjDatabase.Add("@SalesOrderID", pSalesOrderID)
            lobjDatabase.Add("@ContractInvoiceScheduleID", pContractInvoiceScheduleID)
            lobjDatabase.Add("@ActualInvoiceValue", pActualUnitPrice)

            ' The scalar result is converted to Integer; Nothing becomes 0 and DBNull throws.
            Return CType(lobjDatabase.Execute(Database.ResultType.Scalar, , True), Integer)
        End Function

    End Class

End Namespace
