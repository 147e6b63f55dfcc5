' Wraps one stored procedure per method for contract detailed listings, their marks and mark
' items, and a CAD listing import and revision workflow. Each method builds a fresh
' VelveTra.Support.Database command and sends UserName as @username. The CAD methods are also
' keyed by a contract or listing ID and a session GUID string, and several of them serialize
' caller DataSets to XML as input. Returned DataSets get fixed table names by position, or a
' DataSetName built from TableAlias1. The user-field overrides briefly change TableAlias1, the one
' piece of instance state these methods both read and write.
Namespace ContractManagement.Detailed

    ''' <summary>
    ''' Business object whose methods read UserName and ConnectString from the base class. Nearly
    ''' every method here builds its result straight from the Execute return, apart from renaming
    ''' tables.
    ''' </summary>
    Public Class ContractListing

        Inherits VelveTra.Base.BaseBusinessObject


#Region " Constructors "

        ''' <summary>
        ''' Hands the user name and connection string to the base, then fills in the base-class
        ''' aliases and procedure names.
        ''' </summary>
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)
            ' GetDrawings, CopyDrawingsSearch, GetMarks, GetMarkItems, GetListingTotals,
            ' GetMarksOnHold, the production-stage and production-process getters and
            ' GetMarkItemsByUnit read this value, so their DataSetName becomes
            ' "ContractListingObject". The user-field overrides below change it for the length of
            ' a base call.
            TableAlias1 = "ContractListing"
            TableAlias2 = "ContractListing_Meta"
            TableAlias3 = ""
            TableAlias4 = ""
            TableAliasSearch = "ContractListing"
            ' These six names go to base-class properties only. Every method in this class passes
            ' its own procedure name as a literal, so changing these affects only base-class
            ' behaviour.
            StoredProcInsert = "p_obj_contract_detailedlisting_insert"
            StoredProcUpdate = "p_obj_contract_detailedlisting_update"
            StoredProcDelete = "p_obj_contract_detailedlisting_delete"
            StoredProcSearch = "p_obj_contract_detailedlisting_search"
            StoredProcGetByID = "p_obj_contract_detailedlisting_getbyid"
            StoredProcDeleteByID = "p_obj_contract_detailedlisting_deletebyid"
        End Sub

#End Region

#Region " Class Methods "

        ''' <summary>
        ''' Sends the whole DataSet as XML along with the contract, CAD interface ID and session,
        ''' and returns the procedure's scalar as an Integer.
        ''' </summary>
        Public Function CADListingParse(ByVal tobjDataSet As DataSet, ByVal tnContractID As Integer, ByVal tnCadInterfaceID As Integer, ByVal SessionGuid As String) As Integer
            ' Forces a full collection and blocks until pending finalizers have run, before the
            ' possibly large XML string is built. CADListingRevalidateMarks and
            ' CADListingLoadMarks do the same.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_parse", ConnectString, True)
                .Add("@username", UserName)
                ' GetXml writes the current row values of every table with no schema or row-state
                ' information. Rows marked deleted are therefore not included.
                .Add("@XML", tobjDataSet.GetXml)
                .Add("@ContractID", tnContractID)
                .Add("@cadinterfaceid", tnCadInterfaceID)
                .Add("@SessionGuid", SessionGuid)
                ' CInt raises an exception if the scalar cannot convert to an Integer.
                Return CInt(.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True))
            End With
        End Function

        ''' <summary>
        ''' Returns the CAD listing for a contract and session as a DataSet with named tables. The
        ''' three-argument overload below calls the same procedure for a count.
        ''' </summary>
        Public Function CADListingGet(ByVal tnContractID As Integer, ByVal SessionGuid As String) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_get", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ID", tnContractID)
                .Add("@SessionGuid", SessionGuid)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                ' Names are assigned by position, so the procedure must return at least three
                ' result sets in this order. With fewer, Tables(2) throws.
                DataSet.Tables(0).TableName = "ContractDetailedCADListing"
                DataSet.Tables(1).TableName = "ContractDetailedCADListing_Meta"
                DataSet.Tables(2).TableName = "RecordTypeCounts"
                Return DataSet
            End With
        End Function

        Public Function CADListingGet(ByVal tnContractID As Integer, ByVal SessionGuid As String, ByVal pblnCountOnly As Boolean) As Integer
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_get", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ID", tnContractID)
                .Add("@SessionGuid", SessionGuid)
                .Add("@CountOnly", pblnCountOnly)
                Return CInt(.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True))
            End With
        End Function


        ''' <summary>
        ''' Runs the CAD listing delete procedure for one listing ID within a session. The result
        ''' set it gets back is not passed to the caller.
        ''' </summary>
        Public Sub CADListingDelete(ByVal SessionGuid As String, ByVal tnContractListingID As Integer, Optional ByVal tblnNewRecord As Boolean = False)
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_delete", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ID", tnContractListingID)
                ' Defaults to False when omitted, so callers must pass True explicitly to send
                ' @New = 1.
                .Add("@New", tblnNewRecord)
                .Add("@SessionGuid", SessionGuid)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            End With
        End Sub

        ''' <summary>
        ''' Sends only the pending changes of the caller's DataSet to the revalidate procedure. The
        ''' caller's DataSet is not modified here, so its changes stay pending afterwards.
        ''' </summary>
        Public Sub CADListingRevalidateMarks(ByVal SessionGuid As String, ByVal pintContractID As Integer, ByRef pobjDataSet As DataSet, ByVal pblnUserRevalidate As Boolean)

            Dim dsModifiedObjects As DataSet

            GC.Collect()
            GC.WaitForPendingFinalizers()
            ' GetChanges returns Nothing when no row is added, modified or deleted. That case is
            ' handled on the next line.
            dsModifiedObjects = pobjDataSet.GetChanges
            ' With no changes, an empty DataSet is used instead, so GetXml still produces a
            ' document with no rows rather than failing on Nothing.
            If dsModifiedObjects Is Nothing Then dsModifiedObjects = New DataSet

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revalidatemark", ConnectString, True)
                .Add("@username", UserName)
                ' Because this is built from GetChanges, it includes only the changed rows.
                .Add("@XML", dsModifiedObjects.GetXml)
                .Add("@contractid", pintContractID)
                .Add("@UserRevalidate", pblnUserRevalidate)
                .Add("@SessionGuid", SessionGuid)
                .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            End With

        End Sub

        ''' <summary>
        ''' Runs the load-marks procedure for a contract and session. When a revision DataSet is
        ''' supplied, a filtered copy of its ignored rows goes along with four flags.
        ''' RemoveInvalidRevisedMarks and the three Ignore flags are sent only when
        ''' pobjRevisionDataset is not Nothing, and are otherwise dropped.
        ''' </summary>
        Public Sub CADListingLoadMarks(ByVal pintContractID As Integer, ByVal SessionGUID As String, Optional ByRef pobjRevisionDataset As DataSet = Nothing, Optional ByVal IgnoreNewItems As Boolean = False, Optional ByVal IgnoreChangeItems As Boolean = False, Optional ByVal IgnoreRemoveItems As Boolean = False, Optional ByVal RemoveInvalidRevisedMarks As Boolean = False, Optional ByVal pintPersistCrossReferences As Integer = 1)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_load_marks", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@SessionGUID", SessionGUID)
                .Add("@PersistCrossReferences", pintPersistCrossReferences)

                Dim pobjTmpDataset As DataSet

                ' Without a revision DataSet, only username, ContractID, SessionGUID and
                ' PersistCrossReferences are sent.
                If pobjRevisionDataset IsNot Nothing Then
                    ' Clone copies the tables and columns but no rows, so pobjTmpDataset starts
                    ' empty with a matching schema for ImportRow.
                    pobjTmpDataset = pobjRevisionDataset.Clone
                    ' This commits the caller's pending edits. Because the argument is ByRef, the
                    ' caller's DataSet comes back with every row Unchanged and with rows marked
                    ' deleted removed, and rows imported afterwards carry that Unchanged state.
                    pobjRevisionDataset.AcceptChanges()
                    Dim objRow As DataRow
                    ' Only rows of the first table whose Ignore column equals 1 are considered.
                    ' Other rows never reach the XML.
                    For Each objRow In pobjRevisionDataset.Tables(0).Select("Ignore=1")
                        ' A row is left out when its RevisionStatus (0, 1 or 2) matches a flag
                        ' that is True. For example, with IgnoreChangeItems True and the others
                        ' False, an Ignore=1 row with RevisionStatus 1 is skipped, while one with
                        ' RevisionStatus 0 is imported.
                        If Not ((IgnoreNewItems And objRow("RevisionStatus") = 0) _
                        OrElse (IgnoreChangeItems And objRow("RevisionStatus") = 1) _
                        OrElse (IgnoreRemoveItems And objRow("RevisionStatus") = 2)) Then
                            'the item is "ignored" since the newitem, changeitem, removeitem flags are set appropriately
                            pobjTmpDataset.Tables(0).ImportRow(objRow)
                        End If
                    Next
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    ' The XML holds only the rows kept by the loop. If none were kept, it is a
                    ' document with an empty table.
                    .Add("@XML", pobjTmpDataset.GetXml)
                    .Add("@IgnoreNewItems", IgnoreNewItems)
                    .Add("@IgnoreChangeItems", IgnoreChangeItems)
                    .Add("@IgnoreRemoveItems", IgnoreRemoveItems)
                    .Add("@RemoveInvalidRevisedMarks", RemoveInvalidRevisedMarks)
                End If
                ' The scalar result is discarded, so success is known only by the absence of an
                ' exception.
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)

            End With

        End Sub

        Public Function CADListingLoadMarkItems(ByVal pintContractID As Integer, ByVal SessionGUID As String, ByVal ReturnMarkItems As Boolean, ByVal HoldMarksWhenNewMarkItemDoesNotImport As Boolean) As DataSet

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_load_markitems", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@ReturnMarkItems", ReturnMarkItems)
                .Add("@HoldMarksWhenNewMarkItemDoesNotImport", HoldMarksWhenNewMarkItemDoesNotImport)
                .Add("@SessionGUID", SessionGUID)
                Dim pobjDataset As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                ' The table is renamed only when exactly one result set comes back. With zero or
                ' several, the tables keep the names they were returned with.
                If pobjDataset.Tables.Count = 1 Then pobjDataset.Tables(0).TableName = "SourceItems"
                Return (pobjDataset)
            End With

        End Function

        ''' <summary>
        ''' Runs the phase-lot load procedure for the contract and session and discards its scalar
        ''' result.
        ''' </summary>
        Public Sub CADListingLoadPhaseLots(ByVal pintContractID As Integer, ByVal SessionGUID As String)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_load_phase_lots", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@SessionGUID", SessionGUID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)

            End With

        End Sub


        ''' <summary>
        ''' Returns the procedure's scalar as an Integer. The options are sent as integers:
        ''' PersistCrossReferences defaults to 1 and IgnoreInvalidMarks to 0.
        ''' </summary>
        Public Function CADListingLoadUpdateTotals(ByVal pintContractID As Integer, ByVal SessionGUID As String, Optional ByVal pintPersistCrossReferences As Integer = 1, Optional ByVal pintIgnoreInvalidMarks As Integer = 0) As Integer

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_load_update_totals", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@PersistCrossReferences", pintPersistCrossReferences)
                .Add("@IgnoreInvalidMarks", pintIgnoreInvalidMarks)
                .Add("@SessionGUID", SessionGUID)
                Return (CInt(.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)))
            End With

        End Function

        ''' <summary>
        ''' Returns the prepare procedure's scalar as a Byte. CByte throws an OverflowException for
        ''' values outside 0 to 255.
        ''' </summary>
        Public Function CADListingGetRevisions_Prepare(ByVal pintContractID As Integer, ByVal SessionGUID As String) As Byte

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_get_prepare", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@SessionGUID", SessionGUID)
                Return CByte(.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True))
            End With

        End Function

        ''' <summary>
        ''' This method and the next three take the same contract and session keys and discard their
        ''' scalar result. Among the revision methods, data comes back only from Prepare's Byte and
        ''' from CADListingGetRevisions_Results.
        ''' </summary>
        Public Sub CADListingGetRevisions_NewItems(ByVal pintContractID As Integer, ByVal SessionGUID As String)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_get_new_items", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@SessionGUID", SessionGUID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)

            End With

        End Sub

        ''' <summary>
        ''' Same shape as the new-items call, but against the change-items procedure.
        ''' </summary>
        Public Sub CADListingGetRevisions_ChangeItems(ByVal pintContractID As Integer, ByVal SessionGUID As String)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_get_change_items", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@SessionGUID", SessionGUID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With

        End Sub

        ''' <summary>
        ''' Same shape, against the remove-items procedure.
        ''' </summary>
        Public Sub CADListingGetRevisions_RemoveItems(ByVal pintContractID As Integer, ByVal SessionGUID As String)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_get_remove_items", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@SessionGUID", SessionGUID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With

        End Sub

        ''' <summary>
        ''' Same shape, against the status-items procedure.
        ''' </summary>
        Public Sub CADListingGetRevisions_Status(ByVal pintContractID As Integer, ByVal SessionGUID As String)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_get_status_items", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@SessionGUID", SessionGUID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With

        End Sub

        ''' <summary>
        ''' Returns the revision results as five named tables, with a relation between the two
        ''' work-order tables.
        ''' </summary>
        Public Function CADListingGetRevisions_Results(ByVal tnContractID As Integer, ByVal SessionGUID As String) As DataSet

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_get_result_items", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", tnContractID)
                .Add("@SessionGUID", SessionGUID)
                Dim objDataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                ' Names are assigned by position. The procedure must return at least five result
                ' sets, or Tables(4) throws.
                objDataSet.Tables(0).TableName = "ContractDetailedCADListing"
                objDataSet.Tables(1).TableName = "RecordTypeCounts"
                objDataSet.Tables(2).TableName = "NestedMarkItems"
                objDataSet.Tables(3).TableName = "ProductionWorkOrder"
                objDataSet.Tables(4).TableName = "ProductionWorkOrderContract"
                ' Links ProductionWorkOrder (parent) to ProductionWorkOrderContract (child) on
                ' ProductionWorkOrderID. Passing False adds no unique or foreign-key constraints,
                ' so duplicate parent IDs or child rows without a parent do not raise errors.
                objDataSet.Relations.Add("ItemSource", objDataSet.Tables("ProductionWorkOrder").Columns("ProductionWorkOrderID"), objDataSet.Tables("ProductionWorkOrderContract").Columns("ProductionWorkOrderID"), False)
                Return objDataSet
            End With

        End Function

        ''' <summary>
        ''' Runs the revised-items remove procedure with the two hold options as Booleans, and
        ''' discards the scalar.
        ''' </summary>
        Public Sub CADListingRemoveMarkItems(ByVal pintContractID As Integer, ByVal SessionGUID As String, ByVal pblnHoldMarkItems As Boolean, ByVal HoldRemovedSiblingMarkItems As Boolean)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_remove", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                .Add("@HoldMarkItems", pblnHoldMarkItems)
                .Add("@HoldRemovedSiblingMarkItems", HoldRemovedSiblingMarkItems)
                .Add("@SessionGUID", SessionGUID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With

        End Sub

        ''' <summary>
        ''' Runs the revised-items revise procedure and discards the scalar result.
        ''' </summary>
        Public Sub CADListingReviseMarkItems(ByVal pintContractID As Integer, ByVal SessionGUID As String, ByVal pintPersistCrossReferences As Boolean, ByVal HoldRevisedSiblingMarkItems As Boolean)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_revised_items_revise", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                ' Here the value is a Boolean. CADListingLoadMarks and CADListingLoadUpdateTotals
                ' send a parameter of the same name as an Integer that defaults to 1.
                .Add("@PersistCrossReferences", pintPersistCrossReferences)
                .Add("@HoldRevisedSiblingMarkItems", HoldRevisedSiblingMarkItems)
                .Add("@SessionGUID", SessionGUID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With

        End Sub

        ''' <summary>
        ''' Returns the drawings for a listing ID, with DataSetName set from TableAlias1.
        ''' </summary>
        Public Function GetDrawings(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_get_drawings", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                ' Normally gives "ContractListingObject". It would give
                ' "ContractDetailedListingObject" if called while a user-field override has
                ' TableAlias1 switched.
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        ''' <summary>
        ''' Runs the copy-mark procedure from a mark ID to a target listing ID and discards the
        ''' scalar result.
        ''' </summary>
        Public Sub CopyMark(ByVal pintFromMarkID As Integer, ByVal pintToContractListingID As Integer)

            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_copy_mark", ConnectString, True)
                .Add("@username", UserName)
                .Add("@FromContractMarkID", pintFromMarkID)
                .Add("@ToContractListingID", pintToContractListingID)
                .Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End With

        End Sub

        ''' <summary>
        ''' Sends source and target listing IDs plus a drawing name, and returns the result with the
        ''' listing DataSetName.
        ''' </summary>
        Public Function CopyDrawingsSearch(ByVal pintFromContractListingID As Integer, ByVal pintToContractListingID As Integer, ByVal pstrDrawingName As String) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_copy_drawing_search", ConnectString, True)
                .Add("@username", UserName)
                .Add("@FromContractListingID", pintFromContractListingID)
                .Add("@ToContractListingID", pintToContractListingID)
                .Add("@DrawingName", pstrDrawingName)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        ''' <summary>
        ''' Returns the marks of a listing, optionally for one drawing, with the first table named
        ''' "Marks".
        ''' </summary>
        Public Function GetMarks(ByVal pintContractListingID As Integer, Optional ByVal pintContractDrawingID As Integer = 0, Optional ByVal pblnDisplayPhases As Boolean = False, Optional ByVal DisplayInstances As Boolean = False, Optional ByVal DisplayBlackFlagInstances As Boolean = False) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_get_marks", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                ' Always sent, as 0 when no drawing ID is given.
                .Add("@ContractDrawingid", pintContractDrawingID)
                ' Each display option is added as 1 only when True. When False, the parameter is
                ' left out entirely, so the procedure's own default applies.
                If pblnDisplayPhases Then .Add("@DisplayPhases", 1)
                If DisplayInstances Then .Add("@DisplayInstances", 1)
                If DisplayBlackFlagInstances Then .Add("@DisplayBlackFlagInstances", 1)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                DataSet.Tables(0).TableName = "Marks"
                Return DataSet
            End With
        End Function

        ''' <summary>
        ''' Returns the items of one mark, with the first table named "MarkItems".
        ''' </summary>
        Public Function GetMarkItems(ByVal pintContractMarkID As Integer, Optional ByVal MarkGUID As System.Guid = Nothing, Optional ByVal DisplayBlackFlagInstances As Boolean = False) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_get_markitems", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractMarkID)
                ' Omitting MarkGUID gives Guid.Empty, and comparing with Nothing tests against
                ' Guid.Empty. So @MarkGUID is sent only for a non-empty GUID, and an explicit
                ' Guid.Empty is never sent.
                If MarkGUID <> Nothing Then .Add("@MarkGUID", MarkGUID)
                If DisplayBlackFlagInstances Then .Add("@DisplayBlackFlagInstances", 1)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                DataSet.Tables(0).TableName = "MarkItems"
                Return DataSet
            End With
        End Function

        Public Function GetListingTotals(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_get_totals", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        Public Function GetListingTotals(ByVal pintContractID As Long) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_get_totals", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", pintContractID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function


        ''' <summary>
        ''' Returns the procedure's DataSet as it comes back, without setting DataSetName or table
        ''' names.
        ''' </summary>
        Public Function GetCompletedContractListingInventoryAtSite(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_marks_at_site", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Return .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            End With
        End Function

        ''' <summary>
        ''' Like the previous method, it returns the DataSet unchanged.
        ''' </summary>
        Public Function GetContractListingAllocatedInventory(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_allocated_items_in_inventory", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Return .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            End With
        End Function

        ''' <summary>
        ''' Returns marks on hold for a listing ID, with the listing DataSetName applied.
        ''' </summary>
        Public Function GetMarksOnHold(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_cadlisting_get_marks_onhold", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        Public Function GetMarksAtProductionStage(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_marks_at_production_stage", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        Public Function GetMarkItemsAtProductionStage(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_markitems_at_production_stage", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        Public Function GetMarksAtProductionProcess(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_marks_at_production_process", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        Public Function GetMarksInvoiced(ByVal pintContractID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_salesinvoice_getcontractmarks", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractID)
                Return .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            End With
        End Function

        Public Function GetMarkItemsAtProductionProcess(ByVal pintContractListingID As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_markitems_at_production_process", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        Public Function GetMarkItemsByUnit(ByVal pintContractListingID As Integer, ByVal pType As Integer) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_markitem_at_units", ConnectString, True)
                .Add("@username", UserName)
                .Add("@id", pintContractListingID)
                .Add("@Type", pType)
                Dim DataSet As DataSet = .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
                DataSet.DataSetName = TableAlias1 & "Object"
                Return DataSet
            End With
        End Function

        ''' <summary>
        ''' Sends the item type as a 16-bit integer and returns the DataSet unchanged.
        ''' </summary>
        Public Function GetContractItems(ByVal ContractID As Integer, ByVal pintItemTypeID As Int16) As DataSet
            With New VelveTra.Support.Database("p_obj_contract_detailedlisting_get_contractitems", ConnectString, True)
                .Add("@username", UserName)
                .Add("@ContractID", ContractID)
                .Add("@ItemTypeID", pintItemTypeID)
                Return .Execute(VelveTra.Support.Database.ResultType.DataSet, False, True)
            End With
        End Function
#End Region

#Region " UserFields "

        Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As System.Data.DataSet
            ' The base user-field lookup reads TableAlias1, so the alias is switched to
            ' ContractDetailedListing before the call and restored to ContractListing afterwards.
            TableAlias1 = "ContractDetailedListing"
            Try
                Return MyBase.GetUserFieldData(pIntID)
            Finally
                TableAlias1 = "ContractListing"
            End Try
        End Function

        Public Overrides Function GetUserFields() As System.Data.DataSet
            ' As above, the alias is set to ContractDetailedListing and restored to ContractListing
            ' after the base call returns.
            TableAlias1 = "ContractDetailedListing"
            Try
                Return MyBase.GetUserFields()
            Finally
                TableAlias1 = "ContractListing"
            End Try
        End Function

        ''' <summary>
        ''' Same alias switch as the two getters above, so the base writes under
        ''' "ContractDetailedListing". TableAlias1 is set back to "ContractListing" once the base
        ''' call returns.
        ''' </summary>
        Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As System.Data.DataSet)
            TableAlias1 = "ContractDetailedListing"
            MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
            TableAlias1 = "ContractListing"
        End Sub

        ''' <summary>
        ''' Same alias switch around the base update of the user-field definitions.
        ''' </summary>
        Public Overrides Sub UpdateUserFields(ByVal objDataSet As System.Data.DataSet)
            TableAlias1 = "ContractDetailedListing"
            MyBase.UpdateUserFields(objDataSet)
            TableAlias1 = "ContractListing"
        End Sub


#End Region

#Region " Properties "

        ''' <summary>
        ''' Matches the alias used for user fields, not TableAlias1's normal value of
        ''' "ContractListing".
        ''' </summary>
        Public Overrides ReadOnly Property GetBusinessObjectName() As String
            Get
                Return "ContractDetailedListing"
            End Get
        End Property

#End Region

    End Class

End Namespace
