' Handles barcode interface definitions and a barcode upload workflow keyed by a session GUID. The
' constructor points the inherited operations at the BarcodeInterface procedures. Insert and
' Update are overridden so they also send the first row's Script column alongside the dataset XML.
' The batch methods parse a listing under a session, fetch rows back, revalidate or move them, and
' delete the session's rows. The RF methods validate one barcode at a time and step the session.
' Inventory barcodes have their own parse and get pair, which returns two tables linked by ID.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class BarcodeInterface
    Inherits BaseBusinessObject
    
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        
        TableAlias1 = "BarcodeInterface"
        TableAlias2 = "BarcodeInterface_Meta"
        TableAliasSearch = "BarcodeInterface"

        StoredProcInsert = "p_obj_BarcodeInterface_insert"
        StoredProcUpdate = "p_obj_BarcodeInterface_update"
        StoredProcDelete = "p_obj_BarcodeInterface_delete"
        StoredProcSearch = "p_obj_BarcodeInterface_search"
        StoredProcGetByID = "p_obj_BarcodeInterface_getbyid"
        StoredProcDeleteByID = "p_obj_BarcodeInterface_deletebyid"
        StoredProcExport = "p_obj_BarcodeInterface_export"
        StoredProcImport = "p_obj_BarcodeInterface_import"
    End Sub

    ''' <summary>
    ''' With no insert procedure set, this returns 0 without touching the database, because Exit
    ''' Function leaves the default Integer result. Otherwise it sends the dataset XML plus Script
    ''' from row 0 of table 0. The dataset therefore needs a table, a row and a Script column, or
    ''' the indexing throws.
    ''' </summary>
    Public Overrides Function Insert(ByVal tobjDataSet As System.Data.DataSet) As Integer
        If Me.StoredProcInsert = "" Then
            Exit Function
        End If

        Dim lobjDatabase As New Database(Me.StoredProcInsert, Me.ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@XML", tobjDataSet.GetXml)
        lobjDatabase.Add("@Script", tobjDataSet.Tables(0).Rows(0).Item("Script"))

        Return lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Function

    ''' <summary>
    ''' Same shape as Insert, but the parameter is typed Object. GetXml and Tables are therefore
    ''' resolved late-bound at run time, and a non-DataSet argument fails only when the call runs.
    ''' The scalar result is not returned.
    ''' </summary>
    Public Overrides Sub Update(ByVal tobjDataSet As Object)
        If Me.StoredProcUpdate = "" Then
            Exit Sub
        End If

        Dim lobjDatabase As New Database(Me.StoredProcUpdate, Me.ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@XML", tobjDataSet.GetXml)
        lobjDatabase.Add("@Script", tobjDataSet.Tables(0).Rows(0).Item("Script"))

        lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    'data is the barcode listing return
    Public Sub BarcodeListingParse(ByVal tobjDataSet As DataSet, pstrSessionGuid As String, ByVal pintBarcodeInterfaceID As Integer, ByVal pintProcessingOptions As Byte)
        ' StripMetadata acts on the caller's own dataset object before GetXml runs. Any change it
        ' makes is in the XML sent and is also visible to the caller afterward.
        StripMetadata(tobjDataSet)

        Dim lobjDataSet As DataSet
        Dim lobjDatabase As Database

        lobjDatabase = New Database("p_obj_barcode_upload_parse", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@XML", tobjDataSet.GetXml)
        lobjDatabase.Add("@BarcodeInterfaceID", pintBarcodeInterfaceID)
        lobjDatabase.Add("@SessionGuid", pstrSessionGuid)
        ' The Byte options widen to Int32 for the parameter, so values 0 to 255 pass through
        ' unchanged.
        lobjDatabase.Add("@ProcessingOptions", CInt(pintProcessingOptions))

        ' Nothing is returned to the caller. BarcodeListingGet takes the same session GUID to
        ' fetch upload rows.
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Sub
    Public Function BarcodeListingGet(ByVal pstrSessionGuid As String, ByVal pblnGetUnprocessedItems As Boolean) As DataSet
        Dim lobjDataSet As DataSet
        Dim lobjDatabase As Database

        lobjDatabase = New Database("p_obj_barcode_upload_get", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@SessionGuid", pstrSessionGuid)
        ' The flag is passed straight through, so which rows come back is decided by the
        ' procedure.
        lobjDatabase.Add("@GetUnprocessedItems", pblnGetUnprocessedItems)

        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        ' Tables are named by position, so the procedure must return at least three result sets in
        ' this order: uploads, their metadata, then record type counts. Fewer sets raise an index
        ' error here.
        lobjDataSet.Tables(0).TableName = "BarcodeUploads"
        lobjDataSet.Tables(1).TableName = "BarcodeUploads_Meta"
        lobjDataSet.Tables(2).TableName = "RecordTypeCounts"

        Return lobjDataSet

    End Function

    Public Sub RemoveTempWizardRecords(ByVal pstrSessionGuid As String)

        ' Removes the upload rows tied to the session GUID; no result is read.
        Dim lobjDatabase As New Database("p_obj_barcode_upload_delete", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@SessionGUID", pstrSessionGuid)

        lobjDatabase.Execute(Database.ResultType.Scalar, False, True)
    End Sub

    Public Sub BarcodeListingMove(ByVal tobjDataSet As DataSet, pstrSessionGuid As String, ByVal pintProcessingOptions As Byte, Optional ByVal pblnIgnoreInvalidProcesses As Boolean = False, Optional ByVal MovedOn As String = "")
        ' Like BarcodeListingParse, this strips metadata from the caller's dataset before
        ' serialising it.
        StripMetadata(tobjDataSet)

        Dim lobjDatabase As New Database("p_obj_barcode_upload_move", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@XML", tobjDataSet.GetXml)
        lobjDatabase.Add("@SessionGUID", pstrSessionGuid)
        lobjDatabase.Add("@ProcessingOptions", CInt(pintProcessingOptions))
        lobjDatabase.Add("@IgnoreInvalidProcesses", pblnIgnoreInvalidProcesses)
        ' MovedOn is sent only when non-empty, so the default leaves it out.
        ' IgnoreInvalidProcesses is always sent and is False by default.
        If MovedOn <> "" Then
            lobjDatabase.Add("@MovedOn", MovedOn)
        End If

        lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Sub

    Public Sub BarcodeListingRevalidateMarks(ByVal pintBarcodeInterfaceID As Integer, pstrSessionGuid As String, ByRef pobjDataSet As DataSet, ByVal pintProcessingOptions As Byte)
        ' pobjDataSet is ByRef but is never reassigned here, so the caller's variable keeps the
        ' same object that StripMetadata acted on.
        StripMetadata(pobjDataSet)

        Dim lobjDatabase As New Database("p_obj_barcode_upload_revalidatemark", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@XML", pobjDataSet.GetXml)
        lobjDatabase.Add("@BarcodeInterfaceID", pintBarcodeInterfaceID)
        lobjDatabase.Add("@SessionGUID", pstrSessionGuid)
        lobjDatabase.Add("@ProcessingOptions", CInt(pintProcessingOptions))

        lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Sub

    ''' <summary>
    ''' Validates one scanned barcode within the session. The date-time is sent as a string, so its
    ''' format is up to the caller.
    ''' </summary>
    Public Function RFBarcodingValidate(ByVal pstrSessionGUID As String, ByVal pstrBarcode As String, ByVal pintEmployee As Integer, ByVal pstrDateTime As String, pintProposedMovementChildren As Integer) As DataSet
        Dim lobjDatabase As New Database("p_obj_barcode_rf_validate", Me.ConnectString, True)
        Dim lobjDataSet As DataSet

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@SessionGUID", pstrSessionGUID)
        lobjDatabase.Add("@Barcode", pstrBarcode)
        lobjDatabase.Add("@EmployeeID", pintEmployee)
        lobjDatabase.Add("@DateTime", pstrDateTime)
        lobjDatabase.Add("@ProposedMovementChildren", pintProposedMovementChildren)

        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        ' Four tables are named by position, so the procedure must return at least four result
        ' sets, in this order.
        lobjDataSet.Tables(0).TableName = "ReturnValue"
        lobjDataSet.Tables(1).TableName = "Processes"
        lobjDataSet.Tables(2).TableName = "ProposedMovements"
        lobjDataSet.Tables(3).TableName = "MarkItemDetails"

        Return lobjDataSet
    End Function

    ''' <summary>
    ''' Sends the session and the MoveForwards value as given, and returns the procedure's scalar
    ''' result as an Integer.
    ''' </summary>
    Public Function RFBarcodingProgress(ByVal pstrSessionGUID As String, ByVal pintMoveForwards As Integer) As Integer
        Dim lobjDatabase As New Database("p_obj_barcode_rf_progress", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@SessionGUID", pstrSessionGUID)
        lobjDatabase.Add("@MoveForwards", pintMoveForwards)

        Return lobjDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Function

    Public Function RFAddItemToDeliveryNote(ByVal pintPWOCID As Integer, ByVal pintProductionDeliveryNoteID As Integer, ByVal pintProductionProcessID As Integer) As DataSet
        Dim lobjDatabase As New Database("p_obj_barcode_rf_add_item_to_delivery_note", Me.ConnectString, True)
        Dim lobjDataSet As DataSet

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@PWOCID", pintPWOCID)
        lobjDatabase.Add("@NoteID", pintProductionDeliveryNoteID)
        lobjDatabase.Add("@ProcessID", pintProductionProcessID)

        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        ' Only the first result set is renamed; any further sets keep their default names.
        lobjDataSet.Tables(0).TableName = "ReturnValue"

        Return lobjDataSet
    End Function

    Public Sub InventoryBarcodeListingParse(ByVal BarcodeDS As DataSet, SessionGuid As String, ByVal BarcodeInterfaceID As Integer)
        Dim lobjDataSet As DataSet
        Dim lobjDatabase As Database

        lobjDatabase = New Database("p_obj_inventory_barcode_parse", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        ' Unlike BarcodeListingParse, metadata is not stripped first, so the dataset's XML goes as
        ' it is.
        lobjDatabase.Add("@XML", BarcodeDS.GetXml)
        lobjDatabase.Add("@BarcodeInterfaceID", BarcodeInterfaceID)
        lobjDatabase.Add("@SessionGuid", SessionGuid)

        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Sub
    Public Function InventoryBarcodeListingGet(SessionGuid As String) As DataSet

        Dim lobjDataSet As DataSet
        Dim lobjDatabase As Database

        lobjDatabase = New Database("p_obj_inventory_barcode_get", Me.ConnectString, True)

        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@SessionGuid", SessionGuid)

        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)

        ' At least two result sets are required; they are named InventoryBar and MarkItem by
        ' position.
        lobjDataSet.Tables(0).TableName = "InventoryBar"
        lobjDataSet.Tables(1).TableName = "MarkItem"
        ' Links each InventoryBar row to the MarkItem rows with the same ID. The final False
        ' creates no constraints, so MarkItem rows whose ID has no parent are still allowed.
        lobjDataSet.Relations.Add("MarkItem", lobjDataSet.Tables(0).Columns("ID"), lobjDataSet.Tables(1).Columns("ID"), False)

        Return lobjDataSet

    End Function

End Class
End Namespace
