' Handles proposed movements and their items. The constructor names the header and item tables
' with their metadata tables, plus the standard procedures. Each other method sends a caller's
' DataSet as XML to one item procedure with the current user name. GetProcessesToAdd and
' GetMovementItems read candidate and existing items, and AddMovementItems and DeleteMovementItems
' write changes back.
Option Strict Off
Imports System.Data.SqlClient

Namespace Production

    Public Class ProductionProposedMovement
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'set aliases here (or in sub new if you'd prefer)
            Me.TableAlias1 = "ProductionProposedMovement"
            Me.TableAlias2 = "ProductionProposedMovement_Meta"
            Me.TableAlias3 = "ProductionProposedMovementItem"
            Me.TableAlias4 = "ProductionProposedMovementItem_Meta"

            Me.TableAliasSearch = "ProductionProposedMovement"

            ' set stored procedure names here
            Me.StoredProcInsert = "p_obj_production_proposed_movement_insert"
            Me.StoredProcUpdate = "p_obj_production_proposed_movement_update"
            Me.StoredProcDelete = "p_obj_production_proposed_movement_delete"
            Me.StoredProcSearch = "p_obj_production_proposed_movement_search"
            Me.StoredProcGetByID = "p_obj_production_proposed_movement_getbyid"
            Me.StoredProcExport = ""
            Me.StoredProcImport = ""
            Me.StoredProcDeleteByID = ""
        End Sub

        ''' <summary>
        ''' The whole DataSet is serialized, so every row it holds reaches the procedure. The scalar
        ''' result is discarded.
        ''' </summary>
        Public Sub DeleteMovementItems(ByVal pobjDataSet As DataSet)
            Dim ldb As New Support.Database("p_obj_production_proposed_movement_delete_items", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@xml", pobjDataSet.GetXml)
            ldb.Execute(Support.Database.ResultType.Scalar, False, True)
        End Sub

        ''' <summary>
        ''' DisplayInstances is passed as a Boolean flag. The first result table is renamed to match
        ''' TableAlias3, and any further tables keep the names the data layer gives.
        ''' </summary>
        Public Function GetMovementItems(ByVal pobjDataSet As DataSet, ByVal DisplayInstances As Boolean) As DataSet
            Dim ldb As New Support.Database("p_obj_production_proposed_movement_items_get", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@xml", pobjDataSet.GetXml)
            ldb.Add("@DisplayInstances", DisplayInstances)

            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            lds.Tables(0).TableName = "ProductionProposedMovementItem"

            Return lds
        End Function

        ''' <summary>
        ''' Expects four result sets in fixed order: items, documents, work order processes, and
        ''' work order processes on documents. If fewer come back, the first missing index throws,
        ''' and the tables before it have already been renamed.
        ''' </summary>
        Public Function GetProcessesToAdd(ByVal pobjDataSet As DataSet) As DataSet
            Dim ldb As New Support.Database("p_obj_production_proposed_movement_getprocesses_toadd", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@xml", pobjDataSet.GetXml)

            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.DataSet, False, True)
            lds.Tables(0).TableName = "ProductionProposedMovementItem"
            lds.Tables(1).TableName = "ProductionProposedMovementDocuments"
            lds.Tables(2).TableName = "ProductionWorkOrderProcesses"
            lds.Tables(3).TableName = "ProductionWorkOrderProcessesOnDocuments"

            Return lds
        End Function

        ''' <summary>
        ''' Sends the chosen items as XML. The scalar result is kept locally and nothing is returned
        ''' to the caller.
        ''' </summary>
        Public Sub AddMovementItems(ByVal pobjDataSet As DataSet)
            Dim ldb As New Support.Database("p_obj_production_proposed_movement_items_add", Me.ConnectString, True)
            ldb.Add("@username", Me.UserName)
            ldb.Add("@xml", pobjDataSet.GetXml)
            Dim lds As DataSet = ldb.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub
    End Class

End Namespace
