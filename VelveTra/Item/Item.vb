' Wraps the item stored procedures in one business object. Each public method builds a Database
' call on the inherited ConnectString, adds the inherited UserName and its own arguments (often a
' DataSet serialized with GetXml), and returns a scalar, a DataSet or an XML string. The
' constructor fills the inherited table aliases and procedure names. The three import methods swap
' StoredProcImport and TableAlias1 for one inherited Import call and put the old values back
' afterwards. The status and history queries rename the returned tables and link them with
' DataRelations, so callers can walk from parent rows to child rows.
Imports System.Xml
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
    ''' <summary>
    ''' Item business object. The public methods share no state except the inherited UserName,
    ''' ConnectString, table aliases and procedure names set in the constructor.
    ''' </summary>
    Public Class Item
        Inherits BaseBusinessObject
        ''' <summary>
        ''' The three constants supply the by-ID, export and import procedure names assigned in the
        ''' constructor. After construction, the value the import wrappers read and restore is
        ''' DEFAULT_IMPORT_PROCEDURE unless a caller has changed StoredProcImport.
        ''' </summary>
        Private Const DEFAULT_GETBYID_PROCEDURE As String = "p_obj_Item_getbyid"
        Private Const DEFAULT_EXPORT_PROCEDURE As String = "p_obj_item_export"
        Private Const DEFAULT_IMPORT_PROCEDURE As String = "p_obj_item_import"
        ''' <summary>
        ''' Hands user name and connect string to the base, then fills the inherited alias and
        ''' procedure members. Every method below reads UserName and ConnectString back from the
        ''' base, not from these arguments.
        ''' </summary>
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            ' TableAlias1 is the only alias the import wrappers change, and only for the length of
            ' one Import call.
            TableAlias1 = "Item"
            TableAlias2 = "Item_Meta"
            TableAlias3 = "ItemSupplier"
            TableAlias4 = "ItemSupplier_Meta"
            TableAlias5 = "ItemSupplierLength"
            TableAlias6 = "ItemCrossReference"
            TableAlias7 = "ItemCustomer"
            TableAlias8 = "ItemCustomer_Meta"
            TableAlias9 = "ItemLength"
            TableAliasSearch = "Item"
            StoredProcInsert = "p_obj_Item_insert"
            StoredProcUpdate = "p_obj_Item_update"
            StoredProcDelete = "p_obj_Item_delete"
            StoredProcSearch = "p_obj_Item_search"
            StoredProcGetByID = DEFAULT_GETBYID_PROCEDURE
            StoredProcDeleteByID = "p_obj_item_deletebyid"
            StoredProcExport = DEFAULT_EXPORT_PROCEDURE
            StoredProcImport = DEFAULT_IMPORT_PROCEDURE

        End Sub
        ''' <summary>
        ''' Sends the whole DataSet as one XML parameter, plus a Notes value taken from the first
        ''' row of the first table. The scalar the procedure returns becomes the Integer result.
        ''' </summary>
        Public Overrides Function Insert(ByVal tobjDataSet As System.Data.DataSet) As Integer


            ' With no insert procedure name, nothing is executed and the function returns its
            ' default value, 0.
            If StoredProcInsert = "" Then

            Else
                Dim db As New Database(StoredProcInsert, ConnectString, True)

                db.Add("@UserName", UserName)
                db.Add("@XML", tobjDataSet.GetXml)
                ' Notes is sent apart from the XML. When the first table has a Notes column, that
                ' table must have at least one row or Rows(0) throws. DBNull becomes an empty
                ' string, so @Notes is never null.
                If tobjDataSet.Tables(0).Columns.Contains("Notes") Then
                    db.Add("@Notes", IIf(Not IsDBNull(tobjDataSet.Tables(0).Rows(0)("Notes")), tobjDataSet.Tables(0).Rows(0)("Notes"), ""))
                Else
                    db.Add("@Notes", "")
                End If

                ' Execute is called with ResultType.Scalar, and its value is converted to Integer
                ' when assigned to the function result.
                Insert = db.Execute(Database.ResultType.Scalar, False, True)
            End If

        End Function

        ''' <summary>
        ''' Takes the same parameters as Insert, but the argument is typed Object. GetXml, Tables
        ''' and Rows are therefore resolved by late binding at run time, and the object must expose
        ''' them as a DataSet does.
        ''' </summary>
        Public Overrides Sub Update(ByVal tobjDataSet As Object)

            ' An empty update procedure name makes the call do nothing. Otherwise the scalar
            ' result is discarded.
            If StoredProcUpdate = "" Then

            Else
                Dim db As New Database(StoredProcUpdate, ConnectString, True)

                db.Add("@UserName", UserName)
                db.Add("@XML", tobjDataSet.GetXml)
                If tobjDataSet.Tables(0).Columns.Contains("Notes") Then
                    db.Add("@Notes", IIf(Not IsDBNull(tobjDataSet.Tables(0).Rows(0)("Notes")), tobjDataSet.Tables(0).Rows(0)("Notes"), ""))
                Else
                    db.Add("@Notes", "")
                End If

                db.Execute(Database.ResultType.Scalar, False, True)
            End If
        End Sub
        ''' <summary>
        ''' Sends the DataSet XML to the batch procedure in a single call. ExcludeSystemSuppliers is
        ''' passed as given, 0 when omitted, and the scalar result is discarded.
        ''' </summary>
        Public Sub BatchUpdate(ByVal tobjDataSet As System.Data.DataSet, Optional ByVal ExcludeSystemSuppliers As Int16 = 0)
            Dim db As New Database("p_obj_item_batchupdate", ConnectString, True)

            db.Add("@username", UserName)
            db.Add("@XML", tobjDataSet.GetXml)
            db.Add("@ExcludeSystemSuppliers", ExcludeSystemSuppliers)
            db.Execute(Database.ResultType.Scalar, False, True)
        End Sub

        ''' <summary>
        ''' Sends the DataSet XML with both supplier IDs in one call. No rows are filtered or
        ''' checked here, and the scalar result is discarded.
        ''' </summary>
        Public Sub CopySupplierLengths(ByVal pDataSet As DataSet,
                                 ByVal pOriginalSupplier As Integer,
                                 ByVal pNewSupplier As Integer)

            Dim db As Database = New Database("p_obj_item_copysupplierlengths", ConnectString, True)

            db.Add("@username", UserName)
            db.Add("@XML", pDataSet.GetXml)
            db.Add("@OriginalSupplier", pOriginalSupplier)
            db.Add("@NewSupplier", pNewSupplier)

            db.Execute(Database.ResultType.Scalar, False, True)

        End Sub

        ''' <summary>
        ''' Fetches the matrix for one section type and renames the first table PriceMatrix, so
        ''' callers can find it by name.
        ''' </summary>
        Public Function GetPriceMatrix(ByVal tintSectionTypeID As Integer) As System.Data.DataSet
            Dim db As New Database("p_obj_item_get_price_matrix", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@sectiontypeid", tintSectionTypeID)
            Dim ds As DataSet = db.Execute(Database.ResultType.DataSet, False, True)

            ' Tables.Count is used as a Boolean: any non-zero count renames the first table, and
            ' an empty DataSet is returned unchanged.
            If ds.Tables.Count Then ds.Tables(0).TableName = "PriceMatrix"

            Return ds
        End Function

        ''' <summary>
        ''' Writes the whole DataSet back as one XML parameter. Nothing is returned and the scalar
        ''' result is dropped.
        ''' </summary>
        Public Sub UpdatePriceMatrix(ByVal tobjDataSet As System.Data.DataSet)
            Dim db As New Database("p_obj_item_update_price_matrix", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@XML", tobjDataSet.GetXml)
            db.Execute(Database.ResultType.Scalar, False, True)
        End Sub
        ''' <summary>
        ''' Returns a single row, or Nothing, rather than a DataSet.
        ''' </summary>
        Public Function ItemGetExtended(ByVal tnItemID As Integer) As DataRow

            Dim db As New Database("p_obj_item_getbyid_ex", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", tnItemID)

            Dim ds As DataSet = db.Execute(Database.ResultType.DataSet, False, True)

            ' Only a result with exactly one row is returned. Zero rows and several rows both give
            ' Nothing, so callers must test for Nothing. The procedure must return at least one
            ' table or Tables(0) throws.
            If ds.Tables(0).Rows.Count = 1 Then
                Return ds.Tables(0).Rows(0)
            Else
                Return Nothing
            End If

        End Function
        Public Function ItemGetSteelPickerSectionSize(ByVal tnSectionTypeID As Integer) As System.Data.DataSet
            Dim db As New Database("p_obj_item_get_steelpicker_sectionsize", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", tnSectionTypeID)

            Return db.Execute(Database.ResultType.DataSet, False, True)
        End Function
        ''' <summary>
        ''' Builds a navigable history DataSet: item inventory rows, then their transactions, then
        ''' the transaction lines.
        ''' </summary>
        Public Function ItemHistory(ByVal pItemInventoryID As Integer) As System.Data.DataSet
            Dim db As New Database("p_obj_item_history", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@itemInventoryID", pItemInventoryID)

            Dim ds As DataSet = db.Execute(Database.ResultType.DataSet, False, True)

            ' The first table is renamed unconditionally, so the procedure must return at least
            ' one table.
            ds.Tables(0).TableName = "Item History"

            ' A second table is treated as Transactions only if it has a TransactionName column.
            ' The default DataRelation constructor also creates constraints, so Relations.Add
            ' throws if Item History has duplicate ItemInventoryID values or a transaction row has
            ' an ItemInventoryID missing from it.
            If ds.Tables.Count > 1 AndAlso ds.Tables(1).Columns.Contains("TransactionName") Then
                ds.Tables(1).TableName = "Transactions"
                Dim dataRela As New DataRelation("Transactions", ds.Tables("Item History").Columns("ItemInventoryID"), ds.Tables("Transactions").Columns("ItemInventoryID"))
                ds.Relations.Add(dataRela)
            End If

            ' This relation finds the Transactions table by name, so it relies on the block above
            ' having renamed table 1. It links transaction lines to transactions on TransactionID.
            If ds.Tables.Count > 2 AndAlso ds.Tables(2).Columns.Contains("TransactionLineType") Then
                ds.Tables(2).TableName = "Transaction Details"
                Dim dataRela1 As New DataRelation("Transaction Details", ds.Tables("Transactions").Columns("TransactionID"), ds.Tables("Transaction Details").Columns("TransactionID"))
                ds.Relations.Add(dataRela1)
            End If

            Return ds
        End Function

        Public Function ItemStatus(ByVal pItemID As Integer, Optional ByVal pProductionWorkOrderID As Integer = 0, Optional ByVal pMarkID As Integer = 0) As System.Data.DataSet
            Dim db As New Database("p_obj_item_view_status", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@itemid", pItemID)
            If pProductionWorkOrderID <> 0 Then db.Add("@ProductionWorkOrderID", pProductionWorkOrderID)
            If pMarkID <> 0 Then db.Add("@MarkID", pMarkID)

            Dim ds As DataSet = db.Execute(Database.ResultType.DataSet, False, True)
            ' Any result other than exactly 11 tables returns Nothing. After this guard every
            ' Tables.Count test below holds, so only the column checks on tables 1 and 2 decide
            ' whether a relation is added.
            If ds.Tables.Count <> 11 Then Return Nothing

            ' Item Details is the root: most of the relations below use it as parent on ItemID.
            ds.Tables(0).TableName = "Item Details"

            ' Each later relation looks up its parent table by the name given here, so renaming
            ' must happen before the relation that uses it.
            If ds.Tables.Count > 1 And ds.Tables(1).Columns.Contains("InventoryStatus") Then
                ds.Tables(1).TableName = "Current Inventory Status"
                Dim dataRela As New DataRelation("Current Inventory Status", ds.Tables("Item Details").Columns("ItemID"), ds.Tables("Current Inventory Status").Columns("ItemID"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 2 And ds.Tables(2).Columns.Contains("InventoryStatus") And ds.Tables(2).Columns.Contains("Classification") Then
                ds.Tables(2).TableName = "Inventory Status Details"
                ' Links on InventoryStatus alone, while ItemStatus1 links the same two tables on
                ' the FacilityID and InventoryStatusID pair.
                Dim dataRela As New DataRelation("Inventory Status Details", ds.Tables("Current Inventory Status").Columns("InventoryStatus"), ds.Tables("Inventory Status Details").Columns("InventoryStatus"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 3 Then
                ds.Tables(3).TableName = "Outstanding Purchase Orders"
                Dim dataRela As New DataRelation("Outstanding Purchase Orders", ds.Tables("Item Details").Columns("ItemID"), ds.Tables("Outstanding Purchase Orders").Columns("ItemID"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 4 Then
                ds.Tables(4).TableName = "Outstanding Sales Orders"
                Dim dataRela As New DataRelation("Outstanding Sales Orders", ds.Tables("Item Details").Columns("ItemID"), ds.Tables("Outstanding Sales Orders").Columns("ItemID"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 5 Then
                ds.Tables(5).TableName = "Open Production Work Orders"
                Dim dataRela As New DataRelation("Open Production Work Orders", ds.Tables("Item Details").Columns("ItemID"), ds.Tables("Open Production Work Orders").Columns("ItemID"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 6 Then
                ds.Tables(6).TableName = "Production Work Order Details"
                ' This relation joins the two work-order tables on WorkOrderType instead of
                ' ItemID. Production Process Details then hangs below it on ProductionWorkOrderID,
                ' giving three levels from open work orders down to process rows.
                Dim dataRela As New DataRelation("Production Work Order Details", ds.Tables("Open Production Work Orders").Columns("WorkOrderType"), ds.Tables("Production Work Order Details").Columns("WorkOrderType"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 7 Then
                ds.Tables(7).TableName = "Production Process Details"
                Dim dataRela As New DataRelation("Production Process Details", ds.Tables("Production Work Order Details").Columns("ProductionWorkOrderID"), ds.Tables("Production Process Details").Columns("ProductionWorkOrderID"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 8 Then
                ds.Tables(8).TableName = "Inventory Transactions"
                Dim dataRela As New DataRelation("Inventory Transactions", ds.Tables("Item Details").Columns("ItemID"), ds.Tables("Inventory Transactions").Columns("ItemID"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 9 Then
                ds.Tables(9).TableName = "Last/Average Purchase Price"
                Dim dataRela As New DataRelation("Last/Average Purchase Price", ds.Tables("Item Details").Columns("ItemID"), ds.Tables("Last/Average Purchase Price").Columns("ItemID"))
                ds.Relations.Add(dataRela)
            End If

            If ds.Tables.Count > 10 Then
                ds.Tables(10).TableName = "Last/Average Selling Price"
                Dim dataRela As New DataRelation("Last/Average Selling Price", ds.Tables("Item Details").Columns("ItemID"), ds.Tables("Last/Average Selling Price").Columns("ItemID"))
                ds.Relations.Add(dataRela)
            End If

            Return ds
        End Function

        ''' <summary>
        ''' Calls the same procedure with the same parameters as ItemStatus but makes no table-count
        ''' or column checks. All eleven tables are indexed directly, so a shorter result throws
        ''' instead of returning Nothing.
        ''' </summary>
        Public Function ItemStatus1(ByVal pItemID As Integer, Optional ByVal pProductionWorkOrderID As Integer = 0, Optional ByVal pMarkID As Integer = 0) As System.Data.DataSet
            Dim db As New Database("p_obj_item_view_status", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@itemid", pItemID)
            If pProductionWorkOrderID <> 0 Then db.Add("@ProductionWorkOrderID", pProductionWorkOrderID)
            If pMarkID <> 0 Then db.Add("@MarkID", pMarkID)

            Dim ds As DataSet = db.Execute(Database.ResultType.DataSet, False, True)
            ' parentCols and childCols are reused for both composite-key relations. Each is
            ' assigned a new array just before its relation is built.
            Dim parentCols(), childCols() As System.Data.DataColumn
            Dim relItemDetailInven, relItemInvenStatDetail, relItemPurchaseOrders, relItemSalesOrders, relItemWorkOrders, relWorkOrderWorkOrderDetail, relWorkOrderDetailProcessDetail,
            relItemTransaction, relItemLastPurchasePrice, relItemLastSellingPrice As DataRelation

            ds.Tables(0).TableName = "Item Details"

            ds.Tables(1).TableName = "Current Inventory Status"
            relItemDetailInven = New DataRelation("Current Inventory Status",
                ds.Tables("Item Details").Columns("ItemID"),
                ds.Tables("Current Inventory Status").Columns("ItemID"))
            ' Each Relations.Add here also creates a unique constraint on the parent columns and a
            ' foreign key on the child columns. Duplicate parent keys or child rows without a
            ' matching parent make Add throw.
            ds.Relations.Add(relItemDetailInven)

            ds.Tables(2).TableName = "Inventory Status Details"
            ' Composite key: a detail row belongs to the status row with the same FacilityID and
            ' InventoryStatusID. For example, parent facility 2, status 5 matches only detail rows
            ' carrying 2 and 5, not rows with 2 and 6.
            parentCols = New System.Data.DataColumn() _
                 {ds.Tables("Current Inventory Status").Columns("FacilityID"),
                  ds.Tables("Current Inventory Status").Columns("InventoryStatusID")}

            childCols = New System.Data.DataColumn() _
                 {ds.Tables("Inventory Status Details").Columns("FacilityID"),
                  ds.Tables("Inventory Status Details").Columns("InventoryStatusID")}

            relItemInvenStatDetail = New DataRelation("Inventory Status Details", parentCols, childCols)
            ds.Relations.Add(relItemInvenStatDetail)

            ds.Tables(3).TableName = "Outstanding Purchase Orders"
            relItemPurchaseOrders = New DataRelation("Outstanding Purchase Orders",
                ds.Tables("Item Details").Columns("ItemID"),
                ds.Tables("Outstanding Purchase Orders").Columns("ItemID"))
            ds.Relations.Add(relItemPurchaseOrders)

            ds.Tables(4).TableName = "Outstanding Sales Orders"
            relItemSalesOrders = New DataRelation("Outstanding Sales Orders",
                ds.Tables("Item Details").Columns("ItemID"),
                ds.Tables("Outstanding Sales Orders").Columns("ItemID"))
            ds.Relations.Add(relItemSalesOrders)

            ds.Tables(5).TableName = "Open Production Work Orders"
            relItemWorkOrders = New DataRelation("Open Production Work Orders",
                ds.Tables("Item Details").Columns("ItemID"),
                ds.Tables("Open Production Work Orders").Columns("ItemID"))
            ds.Relations.Add(relItemWorkOrders)

            ds.Tables(6).TableName = "Production Work Order Details"
            ' Work order details match open work orders on the FacilityID and WorkOrderTypeID
            ' pair, in the same way as the inventory status relation above.
            parentCols = New System.Data.DataColumn() _
                 {ds.Tables("Open Production Work Orders").Columns("FacilityID"),
                  ds.Tables("Open Production Work Orders").Columns("WorkOrderTypeID")}

            childCols = New System.Data.DataColumn() _
                 {ds.Tables("Production Work Order Details").Columns("FacilityID"),
                  ds.Tables("Production Work Order Details").Columns("WorkOrderTypeID")}

            relWorkOrderWorkOrderDetail = New DataRelation("Production Work Order Details", parentCols, childCols)
            ds.Relations.Add(relWorkOrderWorkOrderDetail)

            ds.Tables(7).TableName = "Production Process Details"
            ' Process rows hang below work order details on ProductionWorkOrderID, the third level
            ' of the work-order chain.
            relWorkOrderDetailProcessDetail = New DataRelation("Production Process Details",
                ds.Tables("Production Work Order Details").Columns("ProductionWorkOrderID"),
                ds.Tables("Production Process Details").Columns("ProductionWorkOrderID"))
            ds.Relations.Add(relWorkOrderDetailProcessDetail)

            ds.Tables(8).TableName = "Inventory Transactions"
            relItemTransaction = New DataRelation("Inventory Transactions",
                ds.Tables("Item Details").Columns("ItemID"),
                ds.Tables("Inventory Transactions").Columns("ItemID"))
            ds.Relations.Add(relItemTransaction)

            ds.Tables(9).TableName = "Last/Average Purchase Price"
            relItemLastPurchasePrice = New DataRelation("Last/Average Purchase Price",
                ds.Tables("Item Details").Columns("ItemID"),
                ds.Tables("Last/Average Purchase Price").Columns("ItemID"))
            ds.Relations.Add(relItemLastPurchasePrice)

            ds.Tables(10).TableName = "Last/Average Selling Price"
            relItemLastSellingPrice = New DataRelation("Last/Average Selling Price",
                ds.Tables("Item Details").Columns("ItemID"),
                ds.Tables("Last/Average Selling Price").Columns("ItemID"))
            ds.Relations.Add(relItemLastSellingPrice)

            Return ds
        End Function

        ''' <summary>
        ''' Asks the procedure about the DataSet sent as XML and turns its scalar answer into a
        ''' Boolean.
        ''' </summary>
        Public Function CheckForLinear(ByVal objDataset As DataSet) As Boolean
            Dim retVal As Integer
            Dim db As New Database("p_obj_item_get_linear", ConnectString, True)

            db.Add("@UserName", UserName)
            db.Add("@XML", objDataset.GetXml)

            retVal = db.Execute(Database.ResultType.Scalar, False, True)

            ' A scalar of 0 gives True, and any other value, for example 1 or -1, gives False.
            ' retVal is an Integer, so the scalar is converted when assigned.
            If retVal = 0 Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function ItemGetSteelPickerGrade(ByVal tnSectionTypeID As Integer, ByVal tsSectionSize As String, Optional ByVal tiItemID As Integer = 0) As System.Data.DataSet
            Dim db As New Database("p_obj_item_get_steelpicker_grade", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", tnSectionTypeID)
            db.Add("@SectionSize", tsSectionSize)
            db.Add("@ItemID", tiItemID)

            Return db.Execute(Database.ResultType.DataSet, False, True)
        End Function

        Public Function GetAlternateGradeItems(ByVal ItemID As Integer) As System.Data.DataSet
            Dim db As New Database("p_obj_item_get_alternategrades", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@id", ItemID)

            Return db.Execute(Database.ResultType.DataSet, False, True)
        End Function

        ''' <summary>
        ''' Returns the unit-price export as indented XML text rather than the raw string from
        ''' Execute.
        ''' </summary>
        Public Function ExportUnitPrices() As String
            'Purpose:   Exports the unit prices for items and suppliers
            'Returns:   A string contain the results of the export
            Dim db As Database
            Dim stm As IO.MemoryStream
            Dim srdr As IO.StreamReader
            Dim strBuffer As String = ""

            db = New Database("p_obj_item_export_unitprices", ConnectString, True)
            db.Add("@username", UserName)

            ' Execute hands back the export as an XML string. It is parsed into an XmlDocument so
            ' it can be written out again with indentation.
            strBuffer = db.Execute(Database.ResultType.Xml, False, True)

            Dim doc As New XmlDocument()
            stm = New IO.MemoryStream()
            ' The writer encodes the output as UTF-16 into the memory stream. Its preamble lets
            ' the StreamReader below recognize that encoding when reading the text back.
            Dim xtw As New XmlTextWriter(stm, System.Text.Encoding.Unicode)

            doc.LoadXml(strBuffer)

            xtw.Formatting = Formatting.Indented
            doc.WriteContentTo(xtw)

            ' Flush pushes buffered text into the stream, and Seek rewinds to the start. Without
            ' either step, ReadToEnd would return a partial or empty string.
            xtw.Flush()
            stm.Seek(0, IO.SeekOrigin.Begin)
            srdr = New IO.StreamReader(stm)
            strBuffer = srdr.ReadToEnd()

            Return strBuffer
        End Function

        Public Function ImportUnitPrices(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1) As String

            'Psedo:     Import an entity based on the specified parameters
            'Inputs:    pXMLFileName -- the name of the xml file containing column metadata and data to import.
            '           pBatchSize -- This indicates the number of rows to be loaded within each batch.
            'Returns:   True, if successful; otherwise, False.

            Dim bolSuccess As Boolean = True
            ' The originals start empty and are captured inside the Try. Finally then restores
            ' them whether Import returns True, returns False or throws.
            Dim strOriginalImportProcedure As String = String.Empty
            Dim strOriginalTableAlias1 As String = String.Empty


            Try
                'Temporarily change the import procedure used for this entity so that
                'import mapping contains the correct column names.
                strOriginalImportProcedure = StoredProcImport
                strOriginalTableAlias1 = TableAlias1

                ' Only StoredProcImport and TableAlias1 are swapped. While Import runs, anything
                ' else using this instance sees the unit-price procedure and alias.
                StoredProcImport = "p_obj_item_import_unitprices"
                TableAlias1 = "ItemSupplierUnitPrices"
                bolSuccess = Import(pXMLFileName, pBatchSize)

            Catch Exception As Exception
                ' Any exception from Import is caught and reported as False, so the caller gets no
                ' exception detail.
                bolSuccess = False
            Finally
                StoredProcImport = strOriginalImportProcedure
                TableAlias1 = strOriginalTableAlias1
            End Try

            ' The Boolean is converted to the declared String return type, so callers receive True
            ' or False as text.
            Return bolSuccess
        End Function

        ''' <summary>
        ''' Returns the customer-price export as the XML string from Execute.
        ''' </summary>
        Public Function ExportCustomerPrices() As String
            'Purpose:   Exports the customer prices for items
            'Returns:   A string contain the results of the export
            Dim db As Database

            db = New Database("p_obj_item_export_customerprices", ConnectString, True)
            db.Add("@username", UserName)

            ' Unlike ExportUnitPrices and ExportSupplierLengths, this result is neither re-parsed
            ' nor indented, so its layout is exactly what Execute produced.
            Return db.Execute(Database.ResultType.Xml, False, True)

        End Function

        Public Function ImportCustomerPrices(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1) As String

            'Psedo:     Import an entity based on the specified parameters
            'Inputs:    pXMLFileName -- the name of the xml file containing column metadata and data to import.
            '           pBatchSize -- This indicates the number of rows to be loaded within each batch.
            'Returns:   True, if successful; otherwise, False.

            Dim bolSuccess As Boolean = True
            ' Uses the same swap-and-restore pattern as ImportUnitPrices. The originals are
            ' restored in Finally even when Import throws.
            Dim strOriginalImportProcedure As String = String.Empty
            Dim strOriginalTableAlias1 As String = String.Empty

            Try
                'Temporarily change the import procedure used for this entity so that
                'import mapping contains the correct column names.
                strOriginalImportProcedure = StoredProcImport
                strOriginalTableAlias1 = TableAlias1

                ' The customer-price procedure and alias take effect only for this one Import
                ' call.
                StoredProcImport = "p_obj_item_import_customerprices"
                TableAlias1 = "ItemCustomerPrices"
                bolSuccess = Import(pXMLFileName, pBatchSize)

            Catch Exception As Exception
                ' Failures are turned into False, and the Boolean becomes text on return, as in
                ' ImportUnitPrices.
                bolSuccess = False
            Finally
                StoredProcImport = strOriginalImportProcedure
                TableAlias1 = strOriginalTableAlias1
            End Try

            Return bolSuccess
        End Function
        ''' <summary>
        ''' Returns the supplier-length export as indented XML text.
        ''' </summary>
        Public Function ExportSupplierLengths() As String
            'Purpose:   Exports the supplier lengths for items
            'Returns:   A string contain the results of the export
            Dim db As Database
            Dim stm As IO.MemoryStream
            Dim srdr As IO.StreamReader
            Dim strBuffer As String = ""

            db = New Database("p_obj_item_export_supplierlength", ConnectString, True)
            db.Add("@username", UserName)

            ' Follows the same pipeline as ExportUnitPrices: parse the XML string, write it
            ' indented as UTF-16 into memory, flush, rewind and read it back as a String.
            strBuffer = db.Execute(Database.ResultType.Xml, False, True)

            Dim doc As New XmlDocument()
            stm = New IO.MemoryStream()
            Dim xtw As New XmlTextWriter(stm, System.Text.Encoding.Unicode)

            doc.LoadXml(strBuffer)

            xtw.Formatting = Formatting.Indented
            doc.WriteContentTo(xtw)

            xtw.Flush()
            ' Rewinding after the flush is required. The stream position sits at the end after
            ' writing, and reading from there yields nothing.
            stm.Seek(0, IO.SeekOrigin.Begin)
            srdr = New IO.StreamReader(stm)
            strBuffer = srdr.ReadToEnd()

            Return strBuffer

        End Function
        Public Function ImportSupplierLengths(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1) As String

            'Psedo:     Import an entity based on the specified parameters
            'Inputs:    pXMLFileName -- the name of the xml file containing column metadata and data to import.
            '           pBatchSize -- This indicates the number of rows to be loaded within each batch.
            'Returns:   True, if successful; otherwise, False.

            Dim bolSuccess As Boolean = True
            ' Uses the same swap-and-restore pattern as the other import wrappers, with the
            ' supplier-length procedure and alias.
            Dim strOriginalImportProcedure As String = String.Empty
            Dim strOriginalTableAlias1 As String = String.Empty

            Try
                'Temporarily change the import procedure used for this entity so that
                'import mapping contains the correct column names.
                strOriginalImportProcedure = StoredProcImport
                strOriginalTableAlias1 = TableAlias1

                StoredProcImport = "p_obj_item_import_supplierlength"
                TableAlias1 = "ItemSupplierLengths"
                bolSuccess = Import(pXMLFileName, pBatchSize)

            Catch Exception As Exception
                ' Any failure inside Import is reported as False rather than raised.
                bolSuccess = False
            Finally
                StoredProcImport = strOriginalImportProcedure
                TableAlias1 = strOriginalTableAlias1
            End Try

            Return bolSuccess
        End Function
        ''' <summary>
        ''' Asks the procedure for a weight and returns the first cell of its result as a Double.
        ''' </summary>
        Public Function GetWeight(ByVal tnItemID As Integer,
                                    ByVal tnQuantity As Double,
                                    ByVal tnLength As Double,
                                    ByVal tnWidth As Double,
                                    ByVal tnUnitID As Integer,
                                    ByVal tnOrderUnitID As Integer) As Double

            Dim db As Database
            Dim ds As DataSet
            Dim dblRet As Double = 0

            db = New Database("p_obj_item_get_weight", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@tnItemID", tnItemID)
            db.Add("@tnQuantity", tnQuantity)
            db.Add("@tnLength", tnLength)
            db.Add("@tnWidth", tnWidth)
            db.Add("@tnUnitID", tnUnitID)
            ' The order unit is sent only when it is positive. Zero or a negative ID leaves
            ' @tnOrderUnitID out of the call.
            If tnOrderUnitID > 0 Then db.Add("@tnOrderUnitID", tnOrderUnitID)

            ds = db.Execute(Database.ResultType.DataSet, False, True)

            ' Reads cell (0,0) of the first table, so the procedure must return at least one row.
            ' DBNull becomes 0, and any other value is converted to Double; for example, a
            ' returned 12.5 comes back as 12.5.
            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                dblRet = 0
            Else
                dblRet = ds.Tables(0).Rows(0)(0)
            End If

            GetWeight = dblRet
        End Function

        ''' <summary>
        ''' Follows the GetWeight pattern without a unit ID. Only the order unit is optional, and it
        ''' is sent only when positive.
        ''' </summary>
        Public Function GetArea(ByVal tnItemID As Integer,
                                  ByVal tnQuantity As Double,
                                  ByVal tnLength As Double,
                                  ByVal tnWidth As Double,
                                  ByVal tnOrderUnitID As Integer) As Double

            Dim db As Database
            Dim ds As DataSet
            Dim dblRet As Double = 0

            db = New Database("p_obj_item_get_area", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@tnItemID", tnItemID)
            db.Add("@tnQuantity", tnQuantity)
            db.Add("@tnLength", tnLength)
            db.Add("@tnWidth", tnWidth)
            If tnOrderUnitID > 0 Then db.Add("@tnOrderUnitID", tnOrderUnitID)

            ds = db.Execute(Database.ResultType.DataSet, False, True)

            ' The first cell of the first row is the result. DBNull gives 0, and an empty result
            ' set makes Rows(0) throw.
            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                dblRet = 0
            Else
                dblRet = ds.Tables(0).Rows(0)(0)
            End If

            GetArea = dblRet
        End Function

        ''' <summary>
        ''' Sends the dimensions together with tnKG and tnUnitPrice. The result is unwrapped from
        ''' cell (0,0), as in GetWeight, with DBNull as 0.
        ''' </summary>
        Public Function GetValue(ByVal tnItemID As Integer,
                                    ByVal tnQuantity As Double,
                                    ByVal tnLength As Double,
                                    ByVal tnWidth As Double,
                                    ByVal tnKG As Double,
                                    ByVal tnUnitPrice As Double,
                                    ByVal tnUnitID As Integer,
                                    ByVal tnOrderUnitID As Integer) As Double

            Dim db As Database
            Dim ds As DataSet
            Dim dblRet As Double = 0

            db = New Database("p_obj_item_get_value", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@tnItemID", tnItemID)
            db.Add("@tnQuantity", tnQuantity)
            db.Add("@tnLength", tnLength)
            db.Add("@tnWidth", tnWidth)
            db.Add("@tnKG", tnKG)
            db.Add("@tnUnitPrice", tnUnitPrice)
            db.Add("@tnUnitID", tnUnitID)
            ' A zero or negative order unit ID omits @tnOrderUnitID, the same rule as GetWeight
            ' and GetArea.
            If tnOrderUnitID > 0 Then db.Add("@tnOrderUnitID", tnOrderUnitID)

            ds = db.Execute(Database.ResultType.DataSet, False, True)

            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                dblRet = 0
            Else
                dblRet = ds.Tables(0).Rows(0)(0)
            End If

            GetValue = dblRet
        End Function
        ''' <summary>
        ''' This overload takes no item ID. It works from quantity, length, unit and the three
        ''' totals, and calls a different procedure from the item-based overload. Calls with six
        ''' arguments select this one, and calls with seven select the other.
        ''' </summary>
        Public Function GetUnitPrice(ByVal tQuantity As Double,
                                       ByVal tLength As Double,
                                       ByVal tUnitID As Integer,
                                       ByVal tTotalArea As Double,
                                       ByVal TotalWeight As Double,
                                       ByVal tTotalValue As Double) As Double

            Dim db As Database
            Dim ds As DataSet
            Dim dblRet As Double = 0

            db = New Database("p_obj_item_get_unit_price_without_itemid", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@Quantity", tQuantity)
            db.Add("@Length", tLength)
            db.Add("@UnitID", tUnitID)
            db.Add("@TotalArea", tTotalArea)
            db.Add("@TotalWeight", TotalWeight)
            db.Add("@TotalValue", tTotalValue)

            ds = db.Execute(Database.ResultType.DataSet, False, True)

            ' Cell (0,0) is returned, with DBNull as 0, so an empty result set throws at Rows(0).
            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                dblRet = 0
            Else
                dblRet = ds.Tables(0).Rows(0)(0)
            End If

            GetUnitPrice = dblRet
        End Function

        ''' <summary>
        ''' Item-based overload. It sends a total price together with the dimensions, tnKG and the
        ''' unit, and every parameter is always added.
        ''' </summary>
        Public Function GetUnitPrice(ByVal tnItemID As Integer,
                                     ByVal tnQuantity As Double,
                                     ByVal tnLength As Double,
                                     ByVal tnWidth As Double,
                                     ByVal tnKG As Double,
                                     ByVal tnTotalPrice As Double,
                                     ByVal tnUnitID As Integer) As Double

            Dim db As Database
            Dim ds As DataSet
            Dim dblRet As Double = 0

            db = New Database("p_obj_item_get_unit_price", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@tnItemID", tnItemID)
            db.Add("@tnQuantity", tnQuantity)
            db.Add("@tnLength", tnLength)
            db.Add("@tnWidth", tnWidth)
            db.Add("@tnKG", tnKG)
            db.Add("@tnTotalPrice", tnTotalPrice)
            db.Add("@tnUnitID", tnUnitID)

            ds = db.Execute(Database.ResultType.DataSet, False, True)

            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                dblRet = 0
            Else
                dblRet = ds.Tables(0).Rows(0)(0)
            End If

            GetUnitPrice = dblRet
        End Function
        Public Function GetLengthFromLinearWeight(ByVal tnItemID As Integer,
                                            ByVal tnWeightKG As Double) As Double

            Dim db As Database
            Dim ds As DataSet
            Dim dblRet As Double = 0

            db = New Database("p_obj_item_get_item_length_from_weight", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@ItemID", tnItemID)
            db.Add("@Weight", tnWeightKG)

            ds = db.Execute(Database.ResultType.DataSet, False, True)

            ' DBNull gives 0, so callers cannot tell a null result from a real zero length.
            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                dblRet = 0
            Else
                dblRet = ds.Tables(0).Rows(0)(0)
            End If

            GetLengthFromLinearWeight = dblRet
        End Function


        ''' <summary>
        ''' The item ID goes in its own parameter next to the DataSet XML. The scalar result is
        ''' discarded.
        ''' </summary>
        Public Sub NestingWizardItemBatchUpdate(ByVal tobjDataSet As System.Data.DataSet, ByVal ItemID As Integer)
            Dim db As New Database("p_obj_item_batchupdate_nesting_wizard", ConnectString, True)

            db.Add("@username", UserName)
            db.Add("@ItemID", ItemID)
            db.Add("@XML", tobjDataSet.GetXml)
            db.Execute(Database.ResultType.Scalar, False, True)
        End Sub
        ''' <summary>
        ''' Looks up rates for the items in the DataSet sent as XML, using a Byte option code.
        ''' </summary>
        Public Function ItemGetRates(ByVal ItemsDataSet As DataSet, ByVal GetRateOption As Byte, Optional ByVal FacilityID As Integer = 1) As System.Data.DataSet
            Dim db As New Database("p_obj_item_get_rates", ConnectString, True)
            db.Add("@username", UserName)
            db.Add("@GetRateOption", GetRateOption)
            db.Add("@XML", ItemsDataSet.GetXml)
            ' FacilityID is 1 when the caller omits it. GetRateOption, being a Byte, can only
            ' carry values from 0 to 255.
            db.Add("@FacilityID", FacilityID)

            Dim ds As DataSet = db.Execute(Database.ResultType.DataSet, False, True)
            ' The first table is renamed Items unconditionally, so the procedure must return at
            ' least one table or this line throws.
            ds.Tables(0).TableName = "Items"

            Return ds
        End Function

    End Class
End Namespace
