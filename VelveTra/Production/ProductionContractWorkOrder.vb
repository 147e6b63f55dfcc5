' Wraps a set of stored procedures for contract work orders on marks and mark items. Each method
' builds a Database command with the caller's user name and its own parameters, runs it, and gives
' any returned tables fixed names so callers can find them by name. The query methods share two
' procedures and differ only in the @Issued or @CountOnly flag they send. The wizard flow writes
' temporary template rows keyed by a session GUID, reads them back as a four-table dataset, and
' saves the edited dataset as XML in one batch insert; RemoveTempWizardRecords clears that
' session's rows. The un-issue methods send either single IDs, or XML that carries only the IDs of
' rows the caller has flagged.
Option Strict Off
Option Explicit On

Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Collections.Concurrent

Imports System.Xml

Namespace Production
Public Class ProductionContractWorkOrder
    Inherits BaseBusinessObject

#Region " Constructor "
    ''' <summary>
    ''' Only the search and get-by-ID procedure names are set for the base class. The insert,
    ''' update, delete, import and export names are left empty, and every write in this class calls
    ''' a named procedure directly instead.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        'Specify the tables that the object represents.
        TableAlias1 = "ProductionContractWorkOrder"
        TableAlias2 = "ProductionContractWorkOrder_Meta"
        TableAlias3 = ""
        TableAlias4 = ""
        TableAliasSearch = "ProductionContractWorkOrder"

        ' Define Stored Procedures
        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDelete = ""
        StoredProcSearch = "p_obj_production_contract_work_order_search"
        StoredProcGetByID = "p_obj_production_contract_work_order_getbyid"
        StoredProcExport = ""
        StoredProcImport = ""
        StoredProcDeleteByID = ""
    End Sub

#End Region

#Region " Methods "
    ' Gets a dataset of mark items ready to be Issued
    Public Function GetNotIssuedMarkItems(ByVal pintContractListingID As Integer) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        ' The same procedure serves GetIssuedMarkItems and GetMarkItemCount. Here @Issued = 0 is
        ' the only value that differs from GetIssuedMarkItems.
        objDB = New Database("p_obj_production_contract_work_order_get_mark_items", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@id", pintContractListingID)
        objDB.Add("@Issued", 0)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "UnIssuedMarkItems"
            ' Tables(0) needs at least one result table. If the procedure returns none, this line
            ' throws IndexOutOfRangeException.
            .Tables(0).TableName = "UnIssuedMarkItems"
            Return objDS
        End With

    End Function

    ' Gets a dataset of mark items already Issued
    Public Function GetIssuedMarkItems(ByVal pintContractListingID As Integer) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_production_contract_work_order_get_mark_items", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@id", pintContractListingID)
        ' @Issued = 1 selects the issued set, so callers reach the table as "IssuedMarkItems"
        ' rather than "UnIssuedMarkItems".
        objDB.Add("@Issued", 1)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "IssuedMarkItems"
            .Tables(0).TableName = "IssuedMarkItems"
            Return objDS
        End With

    End Function

    ' Gets a dataset of number of mark items to be Issued
    Public Function GetMarkItemCount(ByVal pintContractListingID As Integer) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_production_contract_work_order_get_mark_items", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@id", pintContractListingID)
        ' @CountOnly is sent in place of @Issued, so @Issued is not passed at all and the
        ' procedure decides which items are counted.
        objDB.Add("@CountOnly", 1)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "MarkItemCount"
            .Tables(0).TableName = "MarkItemCount"
            Return objDS
        End With

    End Function

    ' Gets a dataset of number of marks to be Issued
    Public Function GetMarkCount(ByVal pintContractListingID As Integer) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        ' This uses the mark-level procedure, not the mark-item one, with the same @CountOnly
        ' switch as GetMarkItemCount.
        objDB = New Database("p_obj_production_contract_work_order_get_marks", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@id", pintContractListingID)
        objDB.Add("@CountOnly", 1)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "MarkCount"
            .Tables(0).TableName = "MarkCount"
            Return objDS
        End With

    End Function

    ' Gets a dataset of Marks ready to be Issued
    Public Function GetNotIssuedMarks(ByVal pintContractListingID As Integer) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_production_contract_work_order_get_marks", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@id", pintContractListingID)
        ' Callers look the table up as "UnIssuedMarks", which is not the same as the dataset name
        ' "UnIssuedMark".
        objDB.Add("@Issued", 0)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "UnIssuedMark"
            .Tables(0).TableName = "UnIssuedMarks"
            Return objDS
        End With

    End Function

    ' Gets a dataset of Marks already Issued
    Public Function GetIssuedMarks(ByVal pintContractListingID As Integer) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_production_contract_work_order_get_marks", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@id", pintContractListingID)
        ' Same procedure and parameters as GetNotIssuedMarks, except that @Issued is 1.
        objDB.Add("@Issued", 1)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "IssuedMarks"
            .Tables(0).TableName = "IssuedMarks"
            Return objDS
        End With

    End Function

    ' UnIssue Marks 
    Public Sub UnIssueMarks(ByVal pintProductionWorkOrderID As Integer, ByVal pintContractMarkPhaseLotID As Integer, ByVal pintLotID As Integer)

        Dim objDB As Database

        ' UnIssueMarkItems calls the same deletebyid procedure. Here the mark-level IDs
        ' (@ContractMarkPhaseLotID and @LotID) are sent, and the item-level ones are not. The
        ' scalar result is discarded.
        objDB = New Database("p_obj_production_contract_work_order_deletebyid", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@WorkOrderID", pintProductionWorkOrderID)
        objDB.Add("@ContractMarkPhaseLotID", pintContractMarkPhaseLotID)
        objDB.Add("@LotID", pintLotID)

        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ' UnIssue MarkItems 
    Public Sub UnIssueMarkItems(ByVal pintProductionWorkOrderID As Integer, ByVal pintContractMarkPhaseLotItemID As Integer, ByVal pintCuttingPlan As Integer)

        Dim objDB As Database

        ' Same procedure as UnIssueMarks, but it sends the item-level IDs
        ' @ContractMarkPhaseLotItemID and @CuttingPlan instead of the lot IDs.
        objDB = New Database("p_obj_production_contract_work_order_deletebyid", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@WorkOrderID", pintProductionWorkOrderID)
        objDB.Add("@ContractMarkPhaseLotItemID", pintContractMarkPhaseLotItemID)
        objDB.Add("@CuttingPlan", pintCuttingPlan)

        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Builds XML that holds only the NestingResultItemListingID of each row marked Uncut and
    ''' passes it to one procedure call. The caller's dataset must contain the ItemSource relation
    ''' and the NestingResultAllocation and NestingResult tables, or the Remove calls below fail.
    ''' </summary>
    Public Sub UnIssueMarkItems_By_NRIL(ByVal NestingResultItemListing As DataSet)

        Dim objDB As Database
        Dim tempDS As DataSet
        Dim tblDR As DataRow
        Dim tempCol As DataColumn

        ' Clone copies the schema, not the rows. tempDS therefore starts with the same tables and
        ' relation but no data.
        tempDS = NestingResultItemListing.Clone
        ' The relation has to go first, because a table that takes part in a relation cannot be
        ' removed from a DataSet.
        tempDS.Relations.Remove("ItemSource")
        tempDS.Tables.Remove("NestingResultAllocation")
        tempDS.Tables.Remove("NestingResult")

        ' Only rows whose Uncut column is True are copied. For example, source rows flagged True,
        ' False and True give two imported rows. If no row matches, the XML sent carries no rows.
        For Each tblDR In NestingResultItemListing.Tables("NestingResultItemListing").Select("Uncut=True")
            tempDS.Tables("NestingResultItemListing").ImportRow(tblDR)
        Next

        ' The loop walks the source table's columns rather than the clone's. This keeps the
        ' collection being enumerated unchanged while columns are removed from the clone.
        ' Afterward, only the ID column is left.
        For Each tempCol In NestingResultItemListing.Tables("NestingResultItemListing").Columns
            If tempCol.ColumnName <> "NestingResultItemListingID" Then
                tempDS.Tables("NestingResultItemListing").Columns.Remove(tempCol.ColumnName)
            End If
        Next


        objDB = New Database("p_obj_production_contract_work_order_contract_deleteby_NRIL", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        ' GetXml writes the data without a schema. For kept IDs 5 and 9, the procedure receives
        ' two row elements, each holding just NestingResultItemListingID.
        objDB.Add("@NestingResultItemListing", tempDS.GetXml)

        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Same pattern as UnIssueMarkItems_By_NRIL. The rows kept are those with UnIssue = True, and
    ''' only ProductionWorkOrderContractID survives. The four other named tables and the ItemSource
    ''' relation must exist in the caller's dataset.
    ''' </summary>
    Public Sub UnIssue_By_PWOC(ByVal ProductionWorkOrderContract As DataSet)

        Dim objDB As Database
        Dim tempDS As DataSet
        Dim tblDR As DataRow
        Dim tempCol As DataColumn

        tempDS = ProductionWorkOrderContract.Clone
        ' The relation is removed before the tables it links, for the same reason as in
        ' UnIssueMarkItems_By_NRIL.
        tempDS.Relations.Remove("ItemSource")
        tempDS.Tables.Remove("ContractDetailedCADListing")
        tempDS.Tables.Remove("RecordTypeCounts")
        tempDS.Tables.Remove("NestedMarkItems")
        tempDS.Tables.Remove("ProductionWorkOrder")

        ' Rows whose UnIssue is False or null are not matched by the filter and are left out.
        For Each tblDR In ProductionWorkOrderContract.Tables("ProductionWorkOrderContract").Select("UnIssue=True")
            tempDS.Tables("ProductionWorkOrderContract").ImportRow(tblDR)
        Next

        For Each tempCol In ProductionWorkOrderContract.Tables("ProductionWorkOrderContract").Columns
            If tempCol.ColumnName <> "ProductionWorkOrderContractID" Then
                tempDS.Tables("ProductionWorkOrderContract").Columns.Remove(tempCol.ColumnName)
            End If
        Next


        objDB = New Database("p_obj_production_contract_work_order_contract_deleteby_PWOC", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        ' The whole trimmed clone is serialized, so the procedure receives one element per
        ' selected contract row, each with only its ID.
        objDB.Add("@ProductionWorkOrderContract", tempDS.GetXml)

        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Single-row overload. It uses a different procedure from the XML overload and adds the
    ''' DeleteWorkOrder flag as a parameter.
    ''' </summary>
    Public Sub UnIssue_By_PWOC(
        ByVal ProductionWorkOrderContractID As Integer,
        ByVal DeleteWorkOrder As Boolean)

        Dim objDB As Database

        objDB = New Database("p_obj_production_contract_work_order_contract_deletebyid", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@WorkOrderContractID", ProductionWorkOrderContractID)
        objDB.Add("@DeleteWorkOrder", DeleteWorkOrder)

        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ' Remove all temporary wizard records of the session
    Public Sub RemoveTempWizardRecords(ByVal pstrSessionGuid As String)

        Dim objDB As Database

        ' Template rows are removed by session GUID only. Every mark and item row created under
        ' that GUID by the two template-create methods is covered by the same call.
        objDB = New Database("p_obj_productionworkorder_template_delete", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@SessionGUID", pstrSessionGuid)

        objDB.Execute(Database.ResultType.Scalar, False, True)
    End Sub


    Public Sub CreateProductionWorkOrderTemplateMark(ByVal pstrSessionGuid As String, ByVal pFacilityID As Integer, ByVal pintMarkID As Integer, ByVal pintQuantity As Integer, ByVal ContractMarkPhaseLotID As Integer, ByVal LotID As Integer, ByVal IsAssemblyMark As Boolean, ByVal pintLicenceMode As Int16, Optional ByVal pintWorkshopID As Integer = -1)

        Dim objDB As Database

        objDB = New Database("p_obj_productionworkorder_template_create", ConnectString, True)

        ' Setup parameters
        objDB.Add("@username", UserName)
        objDB.Add("@GUID", pstrSessionGuid)
        objDB.Add("@MarkID", pintMarkID)
        objDB.Add("@Quantity", pintQuantity)
        objDB.Add("@ContractMarkPhaseLotID", ContractMarkPhaseLotID)
        objDB.Add("@LotID", LotID)
        objDB.Add("@IsAssemblyMark", IsAssemblyMark)
        objDB.Add("@MISVersion", pintLicenceMode)
        ' When no workshop is given, the default of -1 is passed through unchanged.
        objDB.Add("@WorkshopID", pintWorkshopID)
        objDB.Add("@FacilityID", pFacilityID)
        objDB.Execute(Database.ResultType.Scalar, False, True)
    End Sub


    ''' <summary>
    ''' Reads back the session's template rows of the Mark record type. The tables are renamed by
    ''' position, so the procedure must return at least four tables in this order.
    ''' </summary>
    Public Function GetProductionWorkOrderTemplateMarks(ByVal pstrSessionGuid As String, ByVal pintOptimizationMode As Byte) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_productionworkorder_template_get", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@SessionGUID", pstrSessionGuid)
        objDB.Add("@RecordTypeID", RecordType.Mark)
        objDB.Add("@OptimizationMode", pintOptimizationMode)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "ProductionWorkOrders"
            .Tables(0).TableName = "ProductionWorkOrder"
            .Tables(1).TableName = "ProductionWorkOrderTemplate"
            .Tables(2).TableName = "ProductionWorkOrderTemplateProcess"
            ' These are the same four names as GetProductionWorkOrderTemplateMarkItems uses, so
            ' code that reads either result can use one set of table names.
            .Tables(3).TableName = "TypeCounts"
            Return objDS
        End With

    End Function

    ' Save production work orders for marks, called after marks made
    Public Sub CreateProductionWorkOrdersMark(ByRef pobjDS As DataSet, Optional ByVal pFacilityID As Integer = -1)

        Dim objDB As Database

        ' The same batch_insert procedure as CreateProductionWorkOrdersItem, told apart only by
        ' @RecordTypeID.
        objDB = New Database("p_obj_productionworkorder_batch_insert", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        ' GetXml serializes every table and row in the dataset, including any edits the caller
        ' made to the template dataset, as one XML parameter.
        objDB.Add("@XML", pobjDS.GetXml)
        objDB.Add("@RecordTypeID", RecordType.Mark)
        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

#Region " Item related "
    ' Create a temporary item record ready for work order creation
    Public Sub CreateProductionWorkOrderTemplateMarkItem(ByVal pstrSessionGuid As String, ByVal pFacilityID As Integer,
        ByVal pintContractItemID As Integer, ByVal pintContractMarkPhaseLotItemID As Integer, ByVal pLinkID As Integer, ByVal pintLicenceMode As Int16, Optional ByVal pblnUseCam As Boolean = False, Optional ByVal pintWorkshopID As Integer = -1)

        Dim objDB As Database

        objDB = New Database("p_obj_productionworkorder_template_create", ConnectString, True)

        ' Setup parameters
        objDB.Add("@username", UserName)
        objDB.Add("@GUID", pstrSessionGuid)
        objDB.Add("@ContractItemID", pintContractItemID)
        objDB.Add("@ContractMarkPhaseLotItemID", pintContractMarkPhaseLotItemID)
        objDB.Add("@LinkID", pLinkID)
        objDB.Add("@UseCAM", pblnUseCam)
        objDB.Add("@MISVersion", pintLicenceMode)
        ' As with marks, a workshop of -1 is sent as-is when none is given.
        objDB.Add("@WorkshopID", pintWorkshopID)
        objDB.Add("@FacilityID", pFacilityID)
        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ' Get records from productionworkorder_template tables
    Public Function GetProductionWorkOrderTemplateMarkItems(ByVal pstrSessionGuid As String, ByVal pintOptimizationMode As Byte) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        ' Same procedure and table layout as GetProductionWorkOrderTemplateMarks, but filtered by
        ' RecordType.Item.
        objDB = New Database("p_obj_productionworkorder_template_get", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@SessionGUID", pstrSessionGuid)
        objDB.Add("@RecordTypeID", RecordType.Item)
        objDB.Add("@OptimizationMode", pintOptimizationMode)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .DataSetName = "ProductionWorkOrders"
            .Tables(0).TableName = "ProductionWorkOrder"
            .Tables(1).TableName = "ProductionWorkOrderTemplate"
            .Tables(2).TableName = "ProductionWorkOrderTemplateProcess"
            .Tables(3).TableName = "TypeCounts"
            Return objDS
        End With

    End Function

    ' Save production work orders for items, called after items made
    Public Sub CreateProductionWorkOrdersItem(ByRef pobjDS As DataSet, Optional ByVal pFacilityID As Integer = -1)

        Dim objDB As Database

        ' Shares the batch insert with CreateProductionWorkOrdersMark and sends RecordType.Item.
        objDB = New Database("p_obj_productionworkorder_batch_insert", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@XML", pobjDS.GetXml)
        objDB.Add("@RecordTypeID", RecordType.Item)
        objDB.Execute(Database.ResultType.Scalar, False, True)

    End Sub

    ''' <summary>
    ''' Returns three tables and links template rules to workstation rules, so callers can walk from
    ''' a template row to its workstation rows with GetChildRows.
    ''' </summary>
    Public Function TestTemplateRules(ByVal pProductionWorkOrderID As Integer, ByVal pintLicenceMode As Int16, pintWorkshopID As Integer) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_productionworkorder_template_checkrules", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@ProductionWorkOrderID", pProductionWorkOrderID)
        objDB.Add("@MISVersion", pintLicenceMode)
        objDB.Add("@WorkshopID", pintWorkshopID)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .Tables(0).TableName = "CamProcesses"
            .Tables(1).TableName = "TemplateRules"
            .Tables(2).TableName = "WorkStationRules"
            ' Relations.Add also creates constraints by default. It throws if
            ' ProductionWorkOrderTemplateID repeats in TemplateRules, or if a WorkStationRules row
            ' points to a template that is not present.
            .Relations.Add("TemplateWorkStations", .Tables(1).Columns("ProductionWorkOrderTemplateID"), .Tables(2).Columns("ProductionWorkOrderTemplateID"))
            Return objDS
        End With

    End Function

    ''' <summary>
    ''' Unlike most methods here, the result is returned without renaming any tables.
    ''' </summary>
    Public Function TestTemplateRulesShowRules(ByVal pProductionWorkOrderTemplateID As Integer) As DataSet

        Dim objDB As Database

        objDB = New Database("p_obj_productionworkorder_template_checkrules_showvalues", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@ProductionWorkOrderTemplateID", pProductionWorkOrderTemplateID)

        Return objDB.Execute(Database.ResultType.DataSet, False, True)

    End Function

    Public Function TestWorkstationRulesShowRulesByVal(ByVal pProductionWorkOrderTemplateID As Integer, ByVal pProcessID As Integer, ByVal pWorkstationID As Integer, ByVal pRuleID As Integer) As DataSet

        Dim objDB As Database

        objDB = New Database("p_obj_productionworkorder_workstation_checkrules_showvalues", ConnectString, True)

        ' Setup Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@ProductionWorkOrderTemplateID", pProductionWorkOrderTemplateID)
        objDB.Add("@ProcessID", pProcessID)
        objDB.Add("@WorkstationID", pWorkstationID)
        objDB.Add("@FailedRuleID", pRuleID)

        Return objDB.Execute(Database.ResultType.DataSet, False, True)

    End Function

    ''' <summary>
    ''' The caller's whole dataset goes to the procedure as XML. The reply must contain at least
    ''' three tables, which are named by position.
    ''' </summary>
    Public Function GetProductionWorkLoadingGraphData(ByVal pDSDataSet As DataSet) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_production_get_workloaded_data", ConnectString, True)

        ' Set Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@xml", pDSDataSet.GetXml)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .Tables(0).TableName = "Stages"
            .Tables(1).TableName = "Processes"
            .Tables(2).TableName = "Workstations"
            Return objDS
        End With
    End Function

    ''' <summary>
    ''' Same three-table layout as GetProductionWorkLoadingGraphData, with the record type sent
    ''' alongside the XML.
    ''' </summary>
    Public Function GetWorkOrderWizardGraphData(ByVal pDSDataSet As DataSet, ByVal pintRecordType As Byte) As DataSet

        Dim objDB As Database
        Dim objDS As DataSet

        objDB = New Database("p_obj_production_get_work_order_wizard_graph_data", ConnectString, True)

        ' Set Parameters
        objDB.Add("@username", UserName)
        objDB.Add("@RecordType", pintRecordType)
        objDB.Add("@xml", pDSDataSet.GetXml)

        objDS = objDB.Execute(Database.ResultType.DataSet, False, True)
        With objDS
            .Tables(0).TableName = "Stages"
            .Tables(1).TableName = "Processes"
            .Tables(2).TableName = "Workstations"
            Return objDS
        End With
    End Function

#End Region

#End Region
End Class
End Namespace
