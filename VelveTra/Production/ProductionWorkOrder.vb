Option Strict Off
Imports System.Data.SqlClient

Namespace Production


    Public Class ProductionWorkOrder
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionWorkOrder"
            ' Aliases 2 and 4 are the meta tables for aliases 1 and 3, in the same order as the
            ' other production objects.
            Me.TableAlias2 = "ProductionWorkOrder_Meta"
            Me.TableAlias3 = "ProductionWorkOrderProcess"
            Me.TableAlias4 = "ProductionWorkOrderProcess_Meta"

            Me.TableAliasSearch = "ProductionWorkOrder"
            ' set stored procedure names here
            Me.StoredProcInsert = "p_obj_ProductionWorkOrder_insert"
            Me.StoredProcUpdate = "p_obj_ProductionWorkOrder_update"
            Me.StoredProcDelete = "p_obj_ProductionWorkOrder_delete"
            Me.StoredProcSearch = "p_obj_ProductionWorkOrder_search"
            Me.StoredProcGetByID = "p_obj_ProductionWorkOrder_getbyid"
            ' Export and import are set to empty strings, so this object names no procedure for
            ' them.
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = "p_obj_productionworkorder_deletebyid"
        End Sub

        ''' <summary>
        ''' The values are explicit, so reordering the members leaves their integers unchanged.
        ''' </summary>
        Public Enum WorkOrderType
            Contract = 1
            ContractMark = 2
            ContractMarkItem = 3
            NonSteelItem = 4
            ServiceNonProductive = 5
        End Enum

        Public Function GetContractMarksByContract(ByVal pintContractID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_lookup_get_extended", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@lookup_name", "CONTRACTMARKSBYCONTRACT")
            ldb.Add("@p1", pintContractID)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function

        ''' <summary>
        ''' Same lookup procedure as the marks query; only the lookup name differs.
        ''' </summary>
        Public Function GetContractItemsByContract(ByVal pintContractID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_lookup_get_extended", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@lookup_name", "CONTRACTITEMSBYCONTRACT")
            ldb.Add("@p1", pintContractID)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function

        ''' <summary>
        ''' With a work order ID, this reads the contract marks for that work order, filtered by the
        ''' mark ID.
        ''' </summary>
        Public Function GetWorkOrderContractMarks(ByVal pintProductionWorkOrderID As Integer, ByVal pintContractMarkID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_productionworkorder_getcontractmarks", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@id", pintProductionWorkOrderID)
            ldb.Add("@ContractMarkID", pintContractMarkID)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function

        Public Function GetWorkOrderContractMarks(ByVal pintContractMarkID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_productionworkorder_getcontractmarks", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@ContractMarkID", pintContractMarkID)
            ldb.Add("@AddNew", True)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function

        ''' <summary>
        ''' The first table is renamed before GetXml so the XML uses ContractMarks for its root and
        ''' row elements; because the DataSet is passed ByRef and renamed in place, the caller's
        ''' table keeps that name. A DataSet with no tables fails at Tables(0).
        ''' </summary>
        Public Sub AddWorkOrderContractMarks(ByVal pintProductionWorkOrderID As Integer, ByRef pobjDataSet As DataSet)
            pobjDataSet.Tables(0).TableName = "ContractMarks"
            Dim ldb As New Support.Database("p_obj_productionworkorder_addcontractmarks", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@id", pintProductionWorkOrderID)
            ' The add procedure is shared with contract items, and this flag set to True tells it
            ' the XML holds marks.
            ldb.Add("@ContractMarks", True)
            ldb.Add("@XML", pobjDataSet.GetXml())
            ' The scalar result is discarded; only completion matters.
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)
        End Sub


        Public Function GetWorkOrderContractItems(ByVal pintProductionWorkOrderID As Integer, ByVal pintContractItemID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_productionworkorder_getcontractmarks", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@id", pintProductionWorkOrderID)
            ldb.Add("@ContractItemID", pintContractItemID)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function

        Public Function GetWorkOrderContractItems(ByVal pintContractItemID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_productionworkorder_getcontractmarks", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@ContractItemID", pintContractItemID)
            ldb.Add("@AddNew", True)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function


        Public Sub AddWorkOrderContractItems(ByVal pintProductionWorkOrderID As Integer, ByRef pobjDataSet As DataSet)
            ' Renamed to ContractItems so the XML elements match what the shared add procedure is
            ' told to expect when @ContractMarks is False.
            pobjDataSet.Tables(0).TableName = "ContractItems"
            Dim ldb As New Support.Database("p_obj_productionworkorder_addcontractmarks", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@id", pintProductionWorkOrderID)
            ' False selects item handling in the same procedure the mark method calls with True.
            ldb.Add("@ContractMarks", False)
            ldb.Add("@XML", pobjDataSet.GetXml())
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)
        End Sub

        ''' <summary>
        ''' Takes a work order contract row ID, not a contract ID.
        ''' </summary>
        Public Sub DeleteWorkOrderContract(ByVal pintProductionWorkOrderContractID As Integer)
            ' Only the row ID is sent, so the row is found by that ID alone, whether it came from
            ' the mark or the item methods.
            Dim ldb As New Support.Database("p_obj_productionworkorder_deletecontractmark", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@id", pintProductionWorkOrderContractID)
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)
        End Sub

        Public Function GetWorkOrdersForContract(ByVal pintContractID As Integer) As DataSet
            ' The contract ID goes in the parameter named @ID, not @ContractID.
            Dim ldb As New Support.Database("p_obj_productionworkorder_search_bycontract", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@ID", pintContractID)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function
        Public Function GetWorkOrdersForContract(ByVal pintContractID As Integer, ByVal pintPhaseID As Integer) As DataSet
            Dim ldb As New Support.Database("p_obj_productionworkorder_search_bycontract", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@ID", pintContractID)
            ldb.Add("@PhaseID", pintPhaseID)
            Return ldb.Execute(Support.Database.ResultType.DataSet, False, True)
        End Function

        ''' <summary>
        ''' The ID is a work order process ID, not a work order ID. The note attaches to that
        ''' process.
        ''' </summary>
        Public Sub AddWorkOrderProcessNote(ByVal intProductionWorkOrderProcessID As Integer, ByVal strNotes As String)

            Dim ldb As New Support.Database("p_obj_productionworkorder_add_note", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@ID", intProductionWorkOrderProcessID)
            ' The note text is passed as given, with no trimming or empty check here.
            ldb.Add("@Note", strNotes)
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' The scalar result is converted with CInt, so the procedure must return a numeric value.
        ''' </summary>
        Public Function GetWorkOrderItemID(ByVal ProductionWorkOrderID As Integer) As Integer
            Dim ldb As New Support.Database("p_obj_productionworkorder_getitemid", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@ID", ProductionWorkOrderID)
            ' If the procedure returns DBNull, CInt throws InvalidCastException; a Nothing result
            ' converts to 0.
            Return CInt(ldb.Execute(Support.Database.ResultType.Scalar, False, True))
        End Function
    End Class

End Namespace
