Imports VelveTra.Base
Imports VelveTra.Support
Imports VelveTra.Enums

Namespace ContractManagement
''' <summary>
''' All functions relating to database connection and communication for ContractBudgetController
''' </summary>
''' <remarks></remarks>
Public Class ContractBudget
    Inherits BaseBusinessObject
    ''' <summary>
    ''' Initialises ContractBudget class parameters
    ''' </summary>
    ''' <param name="tstrUserName">Logged on username</param>
    ''' <param name="tstrConnectString">Database connection string</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        ' TableAlias1 also names the datasets returned by GetRevisions, GetCostCodes and
        ' GetDefaultEsimate as "ContractBudgetObject", so renaming it changes what callers
        ' receive.
        Me.TableAlias1 = "ContractBudget"
        Me.TableAlias2 = "ContractBudget_Meta"
        Me.TableAlias3 = "ContractBudgetLine"
        Me.TableAlias4 = "ContractBudgetLine_Meta"
        Me.TableAlias5 = "ContractBudgetTransaction"
        Me.TableAlias6 = "ContractBudgetTransaction_Meta"


        Me.TableAliasSearch = "ContractBudget"

        ' GetCostCodes returns Nothing whenever StoredProcGetByID is empty, so this name must stay
        ' set for that method to reach the database.
        Me.StoredProcInsert = "p_obj_contractbudget_insert"
        Me.StoredProcUpdate = "p_obj_contractbudget_update"
        Me.StoredProcDelete = "p_obj_contractbudget_delete"
        Me.StoredProcSearch = "p_obj_contractbudget_search"
        Me.StoredProcGetByID = "p_obj_contractbudget_getbyid"
        Me.StoredProcDeleteByID = "p_obj_contractbudget_deletebyid"

    End Sub
    ''' <summary>
    ''' Gets the revisions for a contract budget
    ''' </summary>
    ''' <param name="pintContractID">Contract budget id</param>
    ''' <returns>Dataset containing revision details</returns>
    ''' <remarks></remarks>
    Public Function GetRevisions(ByVal pintContractID As Integer) As DataSet
        'Creates database object
        Dim lobjDatabase As New Database("p_obj_contractbudget_get_revisions", Me.ConnectString)
        Dim lobjDataset As DataSet

        ' The logged-on user name is sent first on every call in this class.
        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@id", pintContractID)
        lobjDataset = lobjDatabase.Execute()

        ' Only the dataset is named here; its tables keep whatever names Execute gave them.
        lobjDataset.DataSetName = TableAlias1 & "Object"

        Return lobjDataset
    End Function
    ''' <summary>
    ''' Changes and saves contract budget revisions
    ''' </summary>
    ''' <param name="pintContractBudgetName">Budget to change revisions</param>
    ''' <param name="pobjDataSet">Dataset containing revision details</param>
    ''' <param name="pintTransactionType">Transaction type changed</param>
    ''' <remarks></remarks>
    Public Sub ChangeRevisions(ByVal pintContractBudgetName As Integer, ByRef pobjDataSet As DataSet, _
                                ByVal pintTransactionType As Integer)

        'Sets the name of the datatable
        pobjDataSet.Tables(0).TableName = "RevisionChange"

        'Creates database object
        Dim lobjDatabase As New Database("p_obj_contractbudget_change_revisions", Me.ConnectString)

        ' The table is renamed before GetXml because DataSet XML writes each row as an element
        ' named after its table, so the procedure reads "RevisionChange" elements. The rename also
        ' stays on the caller's dataset. A dataset with no tables throws before any database call.
        lobjDatabase.Add("@username", Me.UserName)
        ' pintContractBudgetName holds the budget id and is sent as @ContractBudgetID.
        lobjDatabase.Add("@ContractBudgetID", pintContractBudgetName)
        lobjDatabase.Add("@BudgetTransactionTypeID", pintTransactionType)
        ' GetXml serialises every table in the dataset, but only the first one is renamed.
        lobjDatabase.Add("@XML", pobjDataSet.GetXml())
        lobjDatabase.Execute()
    End Sub
    ''' <summary>
    ''' Adds costcodes to a contract budget
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pintCostCodeBreakdown">Breakdown period</param>
    ''' <param name="pobjDataSet">Dataset containing cost code allocations</param>
    ''' <remarks></remarks>
    Public Sub AddCostCodes(ByVal pintContractBudgetID As Integer, _
                            ByVal pintCostCodeBreakdown As Integer, _
                            ByRef pobjDataSet As DataSet)

        'Sets the name of the datatable
        pobjDataSet.Tables(0).TableName = "CostCodes"

        'Creates database object
        Dim lobjDatabase As New Database("p_obj_contractbudget_add_costcodes", Me.ConnectString)

        ' The table was renamed to "CostCodes" above so the XML elements carry that name.
        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjDatabase.Add("@XML", pobjDataSet.GetXml())
        ' Only the procedure's effect matters; the scalar result is discarded.
        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)

    End Sub
    ''' <summary>
    ''' Deletes contract budget cost code allocations
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pintCostCodeID">Cost code id</param>
    ''' <remarks></remarks>
    Public Sub DeleteCostCodes(ByVal pintContractBudgetID As Integer, ByRef pintCostCodeID As Integer)

        'Creates database object
        Dim lobjDatabase As New Database("p_obj_contractbudget_delete_costcodes", Me.ConnectString)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjDatabase.Add("@CostCodeID", pintCostCodeID)

        ' Runs immediately for one cost code; nothing is batched.
        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)

    End Sub
    ''' <summary>
    ''' Edits the contract budget cost code allocations
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pobjDataSet">Dataset containing cost code allocations</param>
    ''' <remarks></remarks>
    Public Sub EditCostCodes(ByVal pintContractBudgetID As Integer, _
                             ByRef pobjDataSet As DataSet)

        'Sets the name of the datatable
        pobjDataSet.Tables(0).TableName = "CostCodes"

        'Creates database object
        Dim lobjDatabase As New Database("p_obj_contractbudget_edit_costcodes", Me.ConnectString)

        ' EditCostCodes uses the same "CostCodes" element name as AddCostCodes, so both procedures
        ' receive the same XML shape.
        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjDatabase.Add("@XML", pobjDataSet.GetXml())

        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)

    End Sub
    ''' <summary>
    ''' Gets the costcodes for a contract budget
    ''' </summary>
    ''' <param name="tintContractBudgetID">Contract budget id</param>
    ''' <param name="tintBreakdown">Contract breakdown method</param>
    ''' <returns>Dataset containing contract budget cost code and cost line allocations</returns>
    ''' <remarks></remarks>
    Public Function GetCostCodes(ByVal tintContractBudgetID As Integer, ByVal tintBreakdown As Integer, _
                                 Optional ByVal pintCostCodeID As Integer = 0, _
                                 Optional ByVal tintEstimateID As Integer = 0) As DataSet

        ' Callers must handle Nothing, which is returned when no get-by-id procedure name is set.
        If Me.StoredProcGetByID = "" Then
            Return Nothing
        End If

        'create a database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_costcodes", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@contractbudgetid", tintContractBudgetID)
        ' EstimateID and CostCodeID are always sent, so their default of 0 reaches the procedure
        ' as a real value.
        lobjdatabase.Add("@EstimateID", tintEstimateID)
        ' The breakdown is shifted down by one, e.g. 1 is sent as 0 and 2 as 1.
        ' UpdateEstimateTotals sends its value unshifted.
        lobjdatabase.Add("@BreakdownOverPeriod", tintBreakdown - 1)
        lobjdatabase.Add("@CostCodeID", pintCostCodeID)

        Dim lobjDataSet As DataSet = lobjdatabase.Execute()

        lobjDataSet.DataSetName = TableAlias1 & "Object"

        ' Only the first result set is named; any further tables keep their default names.
        lobjDataSet.Tables(0).TableName = "ContractBudget"

        'return the object as a dataset
        Return lobjDataSet

    End Function
    ''' <summary>
    ''' Gets the default estimate for a contract budget
    ''' </summary>
    ''' <param name="tintContractBudgetID">Contract budget id</param>
    ''' <returns>Dataset containing estimate details</returns>
    ''' <remarks></remarks>
    Public Function GetDefaultEsimate(ByVal tintContractBudgetID As Integer) As DataSet

        'create a database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_defaultestimate", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@contractbudgetid", tintContractBudgetID)

        Dim lobjDataSet As DataSet = lobjdatabase.Execute()

        ' The dataset takes the same "ContractBudgetObject" name as GetRevisions and GetCostCodes.
        lobjDataSet.DataSetName = TableAlias1 & "Object"

        'return the object as a dataset
        Return lobjDataSet

    End Function
    ''' <summary>
    ''' Gets contract budget overview data
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pblnIncludeRevisions">Option to include revisions</param>
    ''' <returns>Dataset containing budget overview details</returns>
    ''' <remarks></remarks>
    Public Function GetBudgetOverview(ByVal pintContractBudgetID As Integer, ByVal pblnIncludeRevisions As Boolean) As DataSet

        'Creates database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_overview", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjdatabase.Add("@IncludeRevisions", pblnIncludeRevisions)

        Dim lobjdataset As DataSet = lobjdatabase.Execute()

        ' Unlike the get-by-id style methods, the dataset and its first table share one fixed
        ' name. This pattern repeats in the listing methods below.
        lobjdataset.DataSetName = "BudgetOverview"

        ' The procedure must return at least one result set, or Tables(0) throws.
        lobjdataset.Tables(0).TableName = "BudgetOverview"

        Return lobjdataset

    End Function
    ''' <summary>
    ''' Gets contract budget purchase order items
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pblnIncludeRevisions">Option to include revisions</param>
    ''' <returns>Dataset containing budget purchase order listing</returns>
    ''' <remarks></remarks>
    Public Function GetBudgetPurchaseOrderListing(ByVal pintContractBudgetID As Integer, ByVal pblnIncludeRevisions As Boolean) As DataSet

        'Creates database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_purchase_order_items", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@ContractBudgetID", pintContractBudgetID)
        ' @IncludeRevisions is passed as a Boolean, as in every other listing call in this class.
        lobjdatabase.Add("@IncludeRevisions", pblnIncludeRevisions)

        Dim lobjdataset As DataSet = lobjdatabase.Execute()

        lobjdataset.DataSetName = "BudgetPurchaseOrderListing"

        lobjdataset.Tables(0).TableName = "BudgetPurchaseOrderListing"

        Return lobjdataset

    End Function
    ''' <summary>
    ''' Gets contract budget sales order items
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pblnIncludeRevisions">Option to include revisions</param>
    ''' <returns>Dataset containing budget sales order listing</returns>
    ''' <remarks></remarks>
    Public Function GetBudgetSalesOrderListing(ByVal pintContractBudgetID As Integer, ByVal pblnIncludeRevisions As Boolean) As DataSet

        'Creates database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_sales_order_items", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjdatabase.Add("@IncludeRevisions", pblnIncludeRevisions)

        Dim lobjdataset As DataSet = lobjdatabase.Execute()

        lobjdataset.DataSetName = "BudgetSalesOrderListing"

        lobjdataset.Tables(0).TableName = "BudgetSalesOrderListing"

        Return lobjdataset

    End Function
    ''' <summary>
    ''' Gets contract budget inventory transactions
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pblnIncludeRevisions">Option to include revisions</param>
    ''' <returns>Dataset containing budget inventory transactions</returns>
    ''' <remarks></remarks>
    Public Function GetBudgetInventoryTransactions(ByVal pintContractBudgetID As Integer, ByVal pblnIncludeRevisions As Boolean) As DataSet

        'Creates database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_inventory_transactions", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjdatabase.Add("@IncludeRevisions", pblnIncludeRevisions)

        Dim lobjdataset As DataSet = lobjdatabase.Execute()

        lobjdataset.DataSetName = "BudgetInventoryTransactions"

        lobjdataset.Tables(0).TableName = "BudgetInventoryTransactions"

        Return lobjdataset

    End Function
    ''' <summary>
    ''' Gets contract budget manual postings
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pblnIncludeRevisions">Option to include revisions</param>
    ''' <returns>Dataset containing manual posting information</returns>
    ''' <remarks></remarks>
    Public Function GetBudgetManualPostings(ByVal pintContractBudgetID As Integer, ByVal pblnIncludeRevisions As Boolean) As DataSet

        'Creates database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_manual_postings", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjdatabase.Add("@IncludeRevisions", pblnIncludeRevisions)

        Dim lobjdataset As DataSet = lobjdatabase.Execute()

        lobjdataset.DataSetName = "BudgetManualPostings"

        lobjdataset.Tables(0).TableName = "BudgetManualPostings"

        Return lobjdataset

    End Function
    ''' <summary>
    ''' Gets contract budget employee timesheet entries
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pblnIncludeRevisions">Option to include revisions</param>
    ''' <returns>Dataset containing budget employee timesheet entries</returns>
    ''' <remarks></remarks>
    Public Function GetBudgetEmployeeTimesheets(ByVal pintContractBudgetID As Integer, ByVal pblnIncludeRevisions As Boolean) As DataSet

        'Creates database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_employee_timesheets", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjdatabase.Add("@IncludeRevisions", pblnIncludeRevisions)

        Dim lobjdataset As DataSet = lobjdatabase.Execute()

        lobjdataset.DataSetName = "BudgetEmployeeTimesheets"

        lobjdataset.Tables(0).TableName = "BudgetEmployeeTimesheets"

        Return lobjdataset

    End Function
    ''' <summary>
    ''' Gets contract budget graph information
    ''' </summary>
    ''' <param name="pintContractBudgetID">Contract budget id</param>
    ''' <param name="pblnIncludeRevisions">Option to include revisions</param>
    ''' <returns>Dataset containing contract budget graph information</returns>
    ''' <remarks></remarks>
    Public Function GetBudgetGraphview(ByVal pintContractBudgetID As Integer, ByVal pblnIncludeRevisions As Boolean) As DataSet

        'Creates database object
        Dim lobjdatabase As New Support.Database("p_obj_contractbudget_get_graph_data", Me.ConnectString)

        lobjdatabase.Add("@username", Me.UserName)
        lobjdatabase.Add("@ContractBudgetID", pintContractBudgetID)
        lobjdatabase.Add("@IncludeRevisions", pblnIncludeRevisions)

        Dim lobjdataset As DataSet = lobjdatabase.Execute()

        lobjdataset.DataSetName = "BudgetGraphview"

        lobjdataset.Tables(0).TableName = "BudgetGraphview"

        Return lobjdataset

    End Function

    ''' <summary>
    ''' Used to update the estimate calculated values for contract elements estimates for the given contract
    ''' </summary>
    ''' <param name="pintContractBudgetID">Id of the contract we are updating the estimates of</param>
    ''' <remarks></remarks>
    Public Sub UpdateEstimateTotals(ByVal pintContractBudgetID As Integer, ByRef pintBreakdownOverPeriod As Byte)

        'Creates database object
        Dim lobjDatabase As New Database("p_obj_contractbudget_update_estimate_totals", Me.ConnectString)

        lobjDatabase.Add("@username", Me.UserName)
        lobjDatabase.Add("@ContractBudgetID", pintContractBudgetID)
        ' Byte limits the value to 0 through 255 and is passed without the minus-one shift used in
        ' GetCostCodes.
        lobjDatabase.Add("@BreakdownOverPeriod", pintBreakdownOverPeriod)

        ' The procedure recalculates the totals on the database side; nothing is returned to the
        ' caller.
        lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)
    End Sub

End Class
End Namespace
