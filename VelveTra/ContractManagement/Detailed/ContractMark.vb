' Wraps the database procedures for contract marks: it loads a mark, copies it, rephases it, holds
' and unholds it, black-flags it, reads its status and batch-updates it. Each method builds a
' Database object for one named stored procedure and adds @username from the base object's
' UserName, except the two Tekla status lookups. It then returns a DataSet, an Integer scalar or
' nothing. MarkGUID is the only state held between calls, and it only changes what GetByID sends.
' The status methods give their five result tables names and link them into a Mark, Phase, Lot,
' Item, PurchaseOrder hierarchy.
Imports Microsoft.VisualBasic
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Data
Imports System.Xml

Namespace ContractManagement.Detailed
    Public Class ContractMark
        Inherits BaseBusinessObject

        Private m_MarkGUID As Guid = Guid.Empty
        Public Property MarkGUID() As Guid
            Get
                Return m_MarkGUID
            End Get
            Set(ByVal value As Guid)
                m_MarkGUID = value
            End Set
        End Property

        ''' <summary>
        ''' Fills in the base object's table aliases and procedure names. StoredProcSearch is left
        ''' empty, and the six aliases cover the mark, its phases and its revisions, each with a
        ''' _Meta partner.
        ''' </summary>
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            ' Define Specific Variables
            TableAlias1 = "ContractMark"
            TableAlias2 = "ContractMark_Meta"
            TableAlias3 = "ContractMarkPhase"
            TableAlias4 = "ContractMarkPhase_Meta"
            TableAlias5 = "ContractRevision"
            TableAlias6 = "ContractRevision_Meta"
            TableAliasSearch = "ContractMark"

            StoredProcInsert = "p_obj_contract_detailedlisting_mark_insert"
            StoredProcUpdate = "p_obj_contract_detailedlisting_mark_update"
            StoredProcDelete = "p_obj_contract_detailedlisting_mark_delete"
            StoredProcDeleteByID = "p_obj_contract_detailedlisting_mark_deletebyid"
            StoredProcSearch = ""
            StoredProcGetByID = "p_obj_contract_detailedlisting_mark_getbyid"
        End Sub

        ''' <summary>
        ''' Throws if StoredProcGetByID is blank. Otherwise it runs it for tintEntityID, using
        ''' strRunAsUser in place of the current UserName when one is given, and hands the result to
        ''' the base RenameDataTables.
        ''' </summary>
        Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As System.Data.DataSet
            If StoredProcGetByID = "" Then
                Throw New Exception("This object does not support GetByID functionality")
            End If

            ' Set the user name
            If strRunAsUser = "" Then
                strRunAsUser = UserName
            End If

            ' Setup database object
            Dim objDatabase As New Database(StoredProcGetByID, ConnectString)

            ' Setup parameters and execute
            objDatabase.Add("@username", strRunAsUser)
            objDatabase.Add("@id", tintEntityID)
            ' The optional parameter is sent only after a caller has set MarkGUID. Leaving it at
            ' Guid.Empty means the procedure receives only @username and @id.
            If m_MarkGUID <> Guid.Empty Then
                objDatabase.Add("@MarkGUID", m_MarkGUID)
            End If

            ' Sent as 1 only when requested. When the flag is False the parameter is omitted, not
            ' sent as 0.
            If tblnCancelRecentlyUsed = True Then
                objDatabase.Add("@CancelRecentlyUsed", 1)
            End If

            Dim ds As DataSet = CType(objDatabase.Execute(Database.ResultType.DataSet), DataSet)
            ' With TableAlias1 set to "ContractMark", this gives "ContractMarkObject", the same
            ' name GetContractMarks uses.
            ds.DataSetName = TableAlias1 & "Object"
            RenameDataTables(ds)
            Return ds

        End Function

#Region " Mark Specific "
        ''' <summary>
        ''' Runs the parent-marks procedure for one mark id and returns its DataSet unchanged, with
        ''' no renaming of the set or its tables.
        ''' </summary>
        Function GetAssemblyMarks(ByVal tintEntityID As Integer) As DataSet

            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_get_parentmarks", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", tintEntityID)
            Return CType(objDatabase.Execute(Database.ResultType.DataSet), DataSet)

        End Function
        ''' <summary>This is the function which will create a copy of a mark, ContractMarkPhase, Items, costs, everything related 
        ''' a new story and mark and return the new mark id id</summary>
        ''' <param name="pobjDataSet">The dataset which contains the ids to be used</param>
        ''' <returns>Returns the new mark id for a page redirect</returns>
        Public Function CopyMark(ByVal pobjDataSet As System.Data.DataSet) As Integer
            ' The whole DataSet travels as one XML string from GetXml. CType to Integer throws if
            ' the scalar cannot be converted to an Integer.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_save_as_new", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@XML", pobjDataSet.GetXml)
            Return CType(objDatabase.Execute(Database.ResultType.Scalar), Integer)
        End Function
        ''' <summary>
        ''' Sends the mark-phase id, the target PhaseID and a Quantity, and returns the procedure's
        ''' scalar as an Integer.
        ''' </summary>
        Public Function RephaseMarks(ByVal pintContractMarkPhaseID As Integer, ByVal pintPhaseID As Integer, ByVal pintQuantity As Integer) As Integer

            Dim objDatabase As New Database("p_obj_contract_detailedlisting_rephase_marks", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintContractMarkPhaseID)
            objDatabase.Add("@PhaseID", pintPhaseID)
            objDatabase.Add("@Quantity", pintQuantity)
            Return CType(objDatabase.Execute(Database.ResultType.Scalar), Integer)

        End Function
        ''' <summary>
        ''' Keyed by contract id, not mark id. The DataSet is named "ContractMarkObject" like
        ''' GetByID's, but its tables are not renamed.
        ''' </summary>
        Public Function GetContractMarks(ByVal pintContractID As Integer) As DataSet

            Dim objDatabase As New Database("p_obj_contract_get_marks", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintContractID)
            Dim DataSet As System.Data.DataSet = objDatabase.Execute()
            DataSet.DataSetName = TableAlias1 & "Object"
            Return DataSet

        End Function
        'Will hold the Production Work Orders
        Sub HoldMark(ByVal pintMarkID As Integer, ByVal pstrNotes As String)
            ' The notes are stored through @OnHoldNotes. UnHoldMark takes no notes and sends only
            ' the id.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_hold", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintMarkID)
            objDatabase.Add("@OnHoldNotes", pstrNotes)
            objDatabase.Execute()
        End Sub
        'Will unhold the Production Work Orders
        Sub UnHoldMark(ByVal pintMarkID As Integer)
            ' Counterpart to HoldMark, keyed by the same mark id.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_unhold", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintMarkID)
            objDatabase.Execute()
        End Sub
        Function BlackFlagMark(ByVal ContractListingID As Integer, ByVal MarkGUIDS As Data.DataSet) As Boolean
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_blackflag", ConnectString)
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ContractListingID", ContractListingID)
            objDatabase.Add("@ListingType", 2)
            objDatabase.Add("@GUIDXML", MarkGUIDS.GetXml)
            ' The scalar is negated with Not before CBool. A Boolean True from the procedure
            ' therefore yields False.
            Return CBool(Not objDatabase.Execute(Database.ResultType.Scalar))
        End Function

        'added this for work orders
        Public Function GetMarkStatus(ByVal tintMarkID As Integer, Optional ByVal intContractListingID As Integer = 0, Optional ByVal strMarkName As String = "") As DataSet
            ' The result must hold at least five tables in a fixed order. The tables are named by
            ' position, so fewer tables make Tables(4) throw, and a reordered result puts the
            ' wrong names and relations on them.
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_status", ConnectString)

            ' Setup parameters and execute
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", tintMarkID)
            ' The defaults 0 and "" are still sent as parameters, so the procedure always receives
            ' all four values.
            objDatabase.Add("@ContractListingID", intContractListingID)
            objDatabase.Add("@MarkName", strMarkName)

            'Get the data
            Dim dsMark As DataSet = objDatabase.Execute()

            'Name the tables
            dsMark.Tables(0).TableName = "Mark"
            dsMark.Tables(1).TableName = "MarkPhase"
            dsMark.Tables(2).TableName = "MarkPhaseLot"
            dsMark.Tables(3).TableName = "MarkPhaseLotItem"
            dsMark.Tables(4).TableName = "MarkPhaseLotItemPurchaseOrder"

            'Relate tables
            dsMark.Relations.Add("MarkPhase", dsMark.Tables(0).Columns("MarkID"), dsMark.Tables(1).Columns("MarkID"), False)
            ' False for createConstraints adds no unique or foreign-key constraints. Child rows
            ' whose parent key is absent load without error. Each relation is named after its
            ' child table.
            dsMark.Relations.Add("MarkPhaseLot", dsMark.Tables(1).Columns("ContractMarkPhaseID"), dsMark.Tables(2).Columns("ContractMarkPhaseID"), False)
            dsMark.Relations.Add("MarkPhaseLotItem", dsMark.Tables(2).Columns("ContractMarkPhaseLotID"), dsMark.Tables(3).Columns("ContractMarkPhaseLotID"), False)
            dsMark.Relations.Add("MarkPhaseLotItemPurchaseOrder", dsMark.Tables(3).Columns("ContractMarkPhaseLotItemID"), dsMark.Tables(4).Columns("ContractMarkPhaseLotItemID"), False)

            'Return the dataset
            Return dsMark
        End Function

        Public Function GetMarkStatusForGuid(ByVal ContractListingID As Integer, ByVal MarkGUID As Guid) As DataSet
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_status", ConnectString)

            ' Setup parameters and execute
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@ContractListingID", ContractListingID)
            ' The GUID is added as a Guid value here, whereas the Tekla lookups send it as a
            ' string.
            objDatabase.Add("@MarkGUID", MarkGUID)

            'Get the data
            Dim dsMark As DataSet = objDatabase.Execute()

            'Name the tables
            dsMark.Tables(0).TableName = "Mark"
            dsMark.Tables(1).TableName = "MarkPhase"
            dsMark.Tables(2).TableName = "MarkPhaseLot"
            dsMark.Tables(3).TableName = "MarkPhaseLotItem"
            dsMark.Tables(4).TableName = "MarkPhaseLotItemPurchaseOrder"

            'Relate tables
            dsMark.Relations.Add("MarkPhase", dsMark.Tables(0).Columns("MarkID"), dsMark.Tables(1).Columns("MarkID"), False)
            dsMark.Relations.Add("MarkPhaseLot", dsMark.Tables(1).Columns("ContractMarkPhaseID"), dsMark.Tables(2).Columns("ContractMarkPhaseID"), False)
            dsMark.Relations.Add("MarkPhaseLotItem", dsMark.Tables(2).Columns("ContractMarkPhaseLotID"), dsMark.Tables(3).Columns("ContractMarkPhaseLotID"), False)
            dsMark.Relations.Add("MarkPhaseLotItemPurchaseOrder", dsMark.Tables(3).Columns("ContractMarkPhaseLotItemID"), dsMark.Tables(4).Columns("ContractMarkPhaseLotItemID"), False)

            'Return the dataset
            Return dsMark
        End Function
        Public Function GetMarkStatusForTekla(ByVal ContractListingID As Integer, ByVal ListingType As Byte, ByVal Guid As Guid) As DataSet
            Dim objDatabase As Database = New Database("p_tekla_get_mark_status", ConnectString)
            objDatabase.Add("@ContractListingID", ContractListingID)
            If ListingType = 2 Then
                objDatabase.Add("@MarkGUID", Guid.ToString)
            Else
                objDatabase.Add("@MarkItemGUID", Guid.ToString)
            End If
            Return objDatabase.Execute()
        End Function

        Public Function GetMarkStatusForTekla(ByVal Contract As String, ByVal ListingType As Byte, ByVal Guid As System.Guid) As DataSet
            Dim objDatabase As Database = New Database("p_tekla_get_mark_status", ConnectString)
            objDatabase.Add("@Contract", Contract)
            If ListingType = 2 Then
                objDatabase.Add("@MarkGUID", Guid.ToString)
            Else
                objDatabase.Add("@MarkItemGUID", Guid.ToString)
            End If
            Return objDatabase.Execute()
        End Function
        ''' <summary>
        ''' Sends every option to the batch-update procedure in one call.
        ''' pintCreateProductionWorkOrder is passed as an Integer, while the children and
        ''' append-notes flags are passed as Booleans.
        ''' </summary>
        Public Sub BatchUpdate(ByVal pintMarkID As Integer, ByVal pintCreateProductionWorkOrder As Integer, ByVal pblnUpdateMarkChildren As Boolean, ByVal pstrNotes As String, ByVal pblnAppendNotes As Boolean, ByVal pstrPaintFinish As String, ByVal pintContractMarkPhaseLotID As Integer, ByVal pintBundleID As Integer)

            'Define the database object
            Dim objDatabase As New Database("p_obj_contract_detailedlisting_mark_batchupdate", ConnectString)

            'Setup parameters and execute
            objDatabase.Add("@username", UserName)
            objDatabase.Add("@id", pintMarkID)
            objDatabase.Add("@CreateProductionWorkOrder", pintCreateProductionWorkOrder)
            objDatabase.Add("@UpdateMarkChildren", pblnUpdateMarkChildren)
            objDatabase.Add("@Notes", pstrNotes)
            objDatabase.Add("@AppendNotes", pblnAppendNotes)
            objDatabase.Add("@PaintFinish", pstrPaintFinish)
            objDatabase.Add("@ContractMarkPhaseLotID", pintContractMarkPhaseLotID)
            objDatabase.Add("@ContractBundleID", pintBundleID)
            ' Runs as a scalar call, and the returned value is discarded.
            objDatabase.Execute(Database.ResultType.Scalar)

        End Sub
#End Region

    End Class
End Namespace
