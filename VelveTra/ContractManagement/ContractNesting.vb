' Wraps the stored procedures that store, fetch and price nesting results for contract listings,
' and adds one geometric helper that sizes a haunch cut from a fitting length and two angles. Each
' database method builds a Database object for one named procedure, passes UserName from the base
' class first, and sends tables as DataSet XML. Results are named by position, so these methods
' rely on the exact order and count of result sets the procedures return. ContractNestingSave is
' the largest step: it copies and trims the caller's nesting datasets into one payload before
' saving.
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Xml

Namespace ContractManagement

''' <summary>
''' Holds no state of its own beyond what BaseBusinessObject provides; each method creates its own
''' Database instance, so calls do not depend on each other's order.
''' </summary>
Public Class ContractNesting
    Inherits BaseBusinessObject

    ''' <summary>
    ''' The generic procedure-name members of the base class are set blank, and only the
    ''' delete-by-ID procedure is named; the methods below name their procedures directly instead of
    ''' using these members.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = ""
        TableAlias2 = ""
        TableAlias3 = ""
        TableAlias4 = ""
        TableAliasSearch = ""

        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDelete = ""
        StoredProcSearch = ""
        StoredProcGetByID = ""

        StoredProcDeleteByID = "p_obj_contractnesting_results_delete"
    End Sub

#Region "Enums"

    Public Enum enuNestSourceType
        EstimateListing = 1
        PrelimListing = 2
        DetailListing = 3
    End Enum

#End Region

    ''' <summary>
    ''' Treats pFittingLength as the triangle side opposite angle C, with C = 180 - A - B in
    ''' degrees, and uses the law of sines to find the other sides. Example: length 100, angles 60
    ''' and 60, depth 200 gives opposing side 100, base height 86.60, haunch base 50, iterated
    ''' height 50, profile width 113.40, haunch width 65.47, so Ceiling(50 + 100 + 65.47) returns
    ''' 216.
    ''' </summary>
    Public Function CalculateHaunchWidth(ByVal pFittingLength As Double, _
                                        ByVal pAngleA As Double, _
                                        ByVal pAngleB As Double, _
                                        ByVal pMemberDepth As Double) As Double

        Dim AngleA As Double = pAngleA
        Dim AngleB As Double = pAngleB
        ' Angles summing to 180 make sin C nearly zero, which yields huge or non-finite doubles
        ' rather than an exception, so such input does not reach the Catch below.
        Dim AngleC As Double = 180 - (pAngleA + pAngleB)

        Try

            Dim ProfileWidth As Double
            Dim BaseToHaunchAngle As Double
            Dim IteratedHaunchHeight As Double
            Dim HaunchBase As Double
            Dim HaunchBaseHeight As Double
            Dim OpposingLength As Double
            Dim HaunchWidth As Double


            ' Both sides share the factor pFittingLength / sin C, so this compares sin A with sin
            ' B; the angle with the larger sine ends up in AngleA. Equal sines take the Else
            ' branch, which leaves the same values.
            If DecSin(AngleA) * (pFittingLength / DecSin(AngleC)) > DecSin(AngleB) * (pFittingLength / DecSin(AngleC)) Then
                AngleA = pAngleA
                AngleB = pAngleB
                OpposingLength = DecSin(AngleA) * (pFittingLength / DecSin(AngleC))
            Else
                AngleA = pAngleB
                AngleB = pAngleA
                OpposingLength = DecSin(AngleB) * (pFittingLength / DecSin(AngleC))
            End If


            ' The side opposite the chosen AngleA is recomputed here, so this value, not the one
            ' set inside the If, feeds every step below.
            OpposingLength = DecSin(AngleA) * (pFittingLength / DecSin(AngleC))
            HaunchBaseHeight = DecSin(AngleC) * OpposingLength
            HaunchBase = HaunchBaseHeight / DecTan(AngleA)
            IteratedHaunchHeight = pFittingLength - HaunchBase
            ' The complement of AngleA is used with the remaining depth, e.g. AngleA 60 gives 30
            ' and tan 30 = 0.5774 times the profile width.
            BaseToHaunchAngle = 90 - AngleA
            ' A member depth smaller than HaunchBaseHeight gives a negative profile width, which
            ' shrinks the result instead of failing.
            ProfileWidth = pMemberDepth - HaunchBaseHeight
            HaunchWidth = ProfileWidth * DecTan(BaseToHaunchAngle)
            ' Rounds up to the next whole unit, so any fractional result grows, never shrinks.
            Return Math.Ceiling(IteratedHaunchHeight + HaunchBase * 2 + HaunchWidth)

        Catch ex As Exception
            ' Any exception falls back to the unmodified fitting length.
            Return pFittingLength

        End Try

    End Function


#Region "Helper Functions"

    ''' <summary>
    ''' Converts degrees to radians before Math.Sin, e.g. 30 degrees becomes 0.5236 radians and
    ''' returns 0.5.
    ''' </summary>
    Private Function DecSin(ByVal AngleDegrees As Double) As Double
        Return Math.Sin(Math.PI / 180 * AngleDegrees)
    End Function

    ''' <summary>
    ''' Because Math.PI / 2 is not exact, 90 degrees returns a very large finite number rather than
    ''' infinity.
    ''' </summary>
    Private Function DecTan(ByVal AngleDegrees As Double) As Double
        Return Math.Tan(Math.PI / 180 * AngleDegrees)
    End Function

#End Region


    Public Function Insert(ByVal pSource As enuNestSourceType, ByVal pContractListingID As Integer, ByVal pBatchName As String, ByVal pContractBatchID As Integer, ByVal pMode As Integer, Optional ByVal pDataset As DataSet = Nothing) As Integer
        Dim lobjDatabase As New Database("p_obj_contractnesting_results_insert", ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        If Not pDataset Is Nothing Then
            lobjDatabase.Add("@XML", pDataset.GetXml)
        End If
        lobjDatabase.Add("@ContractListingID", pContractListingID)
        lobjDatabase.Add("@Name", pBatchName)
        If pSource = enuNestSourceType.DetailListing Then
            lobjDatabase.Add("@IsDetailed", 1)
        Else
            lobjDatabase.Add("@IsDetailed", 0)
        End If
        lobjDatabase.Add("@ContractBatchID", pContractBatchID)
        lobjDatabase.Add("@Mode", pMode)

        Return CInt(lobjDatabase.Execute(Database.ResultType.Scalar, False, True))

    End Function

    ''' <summary>
    ''' Same call as the shorter overload with machine settings added. Negative sawblade or grip-end
    ''' values, and a workstation ID of zero or less, leave those parameters out entirely, so they
    ''' act as "not supplied" markers.
    ''' </summary>
    Public Function Insert(ByVal pSource As enuNestSourceType, ByVal pContractListingID As Integer, ByVal pBatchName As String, ByVal pContractBatchID As Integer, _
                           ByVal pWorkstationID As Integer, ByVal pSawbladeThick As Double, ByVal pGripendZone As Double, ByVal pUseEndZone As Boolean, ByVal pMode As Integer, Optional ByVal pDataset As DataSet = Nothing) As Integer
        Dim lobjDatabase As New Database("p_obj_contractnesting_results_insert", ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        If Not pDataset Is Nothing Then
            lobjDatabase.Add("@XML", pDataset.GetXml)
        End If
        lobjDatabase.Add("@ContractListingID", pContractListingID)
        lobjDatabase.Add("@Name", pBatchName)
        If pSource = enuNestSourceType.DetailListing Then
            lobjDatabase.Add("@IsDetailed", 1)
        Else
            lobjDatabase.Add("@IsDetailed", 0)
        End If
        lobjDatabase.Add("@ContractBatchID", pContractBatchID)
        If pWorkstationID > 0 Then
            lobjDatabase.Add("@ProductionWorkstationID", pWorkstationID)
        End If
        If pSawbladeThick >= 0 Then
            lobjDatabase.Add("@SawbladeThick", pSawbladeThick)
        End If
        If pGripendZone >= 0 Then
            lobjDatabase.Add("@GripendZone", pGripendZone)
        End If
        ' The procedure expects the inverse flag: pUseEndZone True sends @NonUseEndZone = 0, False
        ' sends 1.
        If pUseEndZone Then
            lobjDatabase.Add("@NonUseEndZone", 0)
        Else
            lobjDatabase.Add("@NonUseEndZone", 1)
        End If
        lobjDatabase.Add("@Mode", pMode)

        Return CInt(lobjDatabase.Execute(Database.ResultType.Scalar, False, True))

    End Function

    ''' <summary>
    ''' Sends the whole dataset as XML and returns whatever tables the procedure produces, unnamed;
    ''' pDataset must not be Nothing, since GetXml is called on it directly.
    ''' </summary>
    Public Function UpdatePrices(ByVal pDataset As DataSet, ByVal pLicenceMode As Integer) As DataSet

        Dim lobjDatabase As New Database("p_obj_contractnesting_UpdatePrices", ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@XML", pDataset.GetXml)
        lobjDatabase.Add("@Mode", pLicenceMode)

        Return CType(lobjDatabase.Execute(Database.ResultType.DataSet, False, True), DataSet)

    End Function

    Public Function GetResults(ByVal pSource As enuNestSourceType, ByVal pNestResultID As Integer, ByVal pMarks As DataSet, ByVal pMode As Integer) As DataSet

        Dim ldstData As DataSet

        Dim lobjDatabase As New Database("p_obj_contractnesting_results_getbyid", ConnectString, True)

        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@NestResultID", pNestResultID)
        lobjDatabase.Add("@XML", pMarks.GetXml)
        If pSource = enuNestSourceType.DetailListing Then
            lobjDatabase.Add("@IsDetailed", 1)
        Else
            lobjDatabase.Add("@IsDetailed", 0)
        End If
        lobjDatabase.Add("@Mode", pMode)

        ldstData = CType(lobjDatabase.Execute(Database.ResultType.DataSet, False, True), DataSet)

        ' Names are assigned by position, so the procedure must return at least four result sets
        ' in this order or indexing throws.
        ldstData.Tables(0).TableName = "StockListing"
        ldstData.Tables(1).TableName = "ItemListing"
        ldstData.Tables(2).TableName = "UnCutItems"
        ldstData.Tables(3).TableName = "UnCutMarks"

        Return ldstData

    End Function

    ''' <summary>
    ''' Loads a saved nest and names its result sets; the first ten are required, the eleventh and
    ''' twelfth are named only when present. The inventory locations stored as XML in the Nesting
    ''' row are then expanded into their own table.
    ''' </summary>
    Public Function ContractNestingRetrieve(ByVal NestResultID As Integer) As DataSet

        Dim finaldataset As New DataSet
        Dim xmlDoc As New XmlDocument

        Dim database As New Database("p_obj_contractnesting_getbyid", ConnectString, True)

        database.Add("@UserName", UserName)
        database.Add("@id", NestResultID)

        Dim dataset As DataSet = CType(database.Execute(Database.ResultType.DataSet, False, True), DataSet)

        dataset.Tables(0).TableName = "RequiredItems"
        dataset.Tables(1).TableName = "ItemSource"
        dataset.Tables(2).TableName = "ItemLengths"
        dataset.Tables(3).TableName = "PurchaseOrders"
        dataset.Tables(4).TableName = "SourceItems"
        dataset.Tables(5).TableName = "WeldedBars"
        dataset.Tables(6).TableName = "Nesting"
        dataset.Tables(7).TableName = "NestingResultAllocation"
        dataset.Tables(8).TableName = "NestingResultItemListing"
        dataset.Tables(9).TableName = "Messages"
        If dataset.Tables.Count >= 11 Then
            dataset.Tables(10).TableName = "PrelimMapping"
        End If

        If dataset.Tables.Count >= 12 Then
            dataset.Tables(11).TableName = "LengthsMapping"
        End If

        ' Inventory Locations
        xmlDoc.LoadXml(dataset.Tables("Nesting").Rows(0).Item("InventoryLocations").ToString)
        ' The first Nesting row must exist and its InventoryLocations value must be XML that
        ' ReadXml turns into a table named InventoryLocations; otherwise the lookup below returns
        ' Nothing and Copy throws.
        Dim reader As IO.StringReader = New IO.StringReader(xmlDoc.InnerXml)
        finaldataset.ReadXml(reader)
        ' A DataTable can belong to only one DataSet, so a copy is added rather than the table
        ' read into the temporary dataset.
        dataset.Tables.Add(finaldataset.Tables("InventoryLocations").Copy)

        Return dataset

    End Function

    ''' <summary>
    ''' Builds one XML payload for the save procedure from copies of the caller's datasets, so the
    ''' ByRef arguments are read but not altered here. Steps: renumber stock IDs, drop display-only
    ''' columns, rename the item key, append a settings row with the call's options, add the
    ''' required-item tables, then save and name the returned tables.
    ''' </summary>
    Public Function ContractNestingSave(ByRef ResultItems As DataSet, ByRef NestSettings As DataSet, ByRef RequiredItems As DataSet _
                                       , ByVal ContractListingID As Integer _
                                       , ByVal ContractBatchID As Integer _
                                       , ByVal ProductionWorkStationID As Integer _
                                       , ByVal MaterialSource As Byte _
                                       , ByVal PrelimAllocation As Byte _
                                       , ByVal UseFreeInventory As Boolean _
                                       , ByVal UseFreePurchaseOrders As Boolean _
                                       , ByVal AutoReleasePO As Boolean _
                                       , ByVal SavedNestName As String _
                                       , ByVal SavedNestDescription As String _
                                       , ByVal EDIListingTypeID As Byte _
                                       , ByVal LicenceMode As Integer _
                                       , ByVal NestSourceType As Byte _
                                       , ByVal UseSuppliers As Boolean _
                                       , ByVal UseMultipleSuppliers As Boolean _
                                       , ByVal InventoryLookup As String _
                                       , ByVal FacilityID As Integer _
                                       , ByVal DeliveryLocationID As Integer _
                                       , ByVal DeliveryDate As Nullable(Of Date) _
                                       , ByVal UseCAM As Boolean _
                                       , ByVal UseDXF As Boolean _
                                       , ByVal DXFLocation As String _
                                        ) As DataSet

        Dim lresultItem As New DataSet
        Dim InventorySourceDataSet As New DataSet


        Dim myTable As New DataTable
        Dim ldstRollingReferences As DataSet
        Dim stkid As Integer
        Dim CAL As DataRow
        Dim myDatabase As Database
        Dim myResultDataset As DataSet

        Dim myDataRow As DataRow
        Dim row As DataRow
        Dim rows() As DataRow
        Dim s As String

        ' The comma-separated inventory lookup becomes one integer row per token, e.g. "3,7" gives
        ' rows 3 and 7; an empty string or non-numeric token makes CInt throw.
        InventorySourceDataSet.Tables.Add("InventoryLocations")
        InventorySourceDataSet.Tables("InventoryLocations").Columns.Add("InventoryLocationID", GetType(Integer))

        For Each s In InventoryLookup.Split(","c)
            myDataRow = InventorySourceDataSet.Tables("InventoryLocations").NewRow
            myDataRow.Item("InventoryLocationID") = CInt(s)
            InventorySourceDataSet.Tables("InventoryLocations").Rows.Add(myDataRow)
        Next

        ' get the NEXT stockID to udate the coveredavailablelength
        lresultItem = ResultItems.Copy
        ' New stock IDs start above the current maximum, e.g. IDs 1, 2, 5 give 6, 7, 8 in row
        ' order. Starting above every existing ID keeps a renumbered mark item from matching a
        ' later stock row's old ID. With no rows stkid stays 0, but the loop below then does
        ' nothing.
        If lresultItem.Tables("CoveredAvailableLength").Rows.Count > 0 Then
            stkid = CType(lresultItem.Tables("CoveredAvailableLength").Compute("Max(StockID)", ""), Integer) + 1
        End If

        ' update StockId of calandmark to match the updated CovAvaLenght of stockid
        For Each CAL In lresultItem.Tables("CoveredAvailableLength").Rows
            ' Accept is taken from the grouped row only when exactly one grouped row shares the
            ' LinkID; zero or several matches leave the stock row's Accept as it was.
            rows = lresultItem.Tables("GroupedCoveredAvailableLength").Select("LinkID=" + CAL.Item("LinkID").ToString)
            If rows.Count = 1 Then
                CAL.Item("Accept") = CType(rows(0).Item("Accept"), Boolean)
            End If
            ' Moves the mark items cut from this stock row to the new ID. The filter reads the
            ' row's old StockID, so this must run before the row itself is renumbered below.
            For Each row In lresultItem.Tables("CoveredMarkItem").Select("ItemID=" + CAL.Item("ItemID").ToString + " And StockID=" + CAL.Item("StockID").ToString + " And AvailableLengthsID=" + CAL.Item("AvailableLengthsID").ToString)
                row.Item("StockID") = stkid
            Next

            ' update the stock id
            CAL.Item("StockID") = stkid
            stkid = stkid + 1

            ' Each stock row's unit price is overwritten with its supplier unit price before
            ' saving.
            CAL.Item("UnitPrice") = CAL.Item("SupplierUnitPrice")

        Next

        ' Not needed
        lresultItem.Relations.Remove("ItemSource")
        ' DataSet refuses to remove tables or columns still bound by a relation or constraint, so
        ' the relation is dropped first. Each Columns.Remove by name throws when the column is
        ' absent, so the incoming tables must contain every column listed.
        lresultItem.Tables.Remove("GroupedCoveredAvailableLength")
        lresultItem.Tables.Remove("GroupedCoveredMarkItem")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("Item")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("Cost")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("Weight")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("Area")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("PurchaseOrder")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("Source")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("SourceType")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("WasteDivider")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("YardReference")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("TrackingNumber")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("CastReference")
        lresultItem.Tables("CoveredAvailableLength").Columns.Remove("CEMark")

        ' Removes descriptive mark columns so only keys and nesting values go into the saved XML.
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("ItemGroupID")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("Drawing")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("ParentMark")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("Mark")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("MarkItem")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("Quantity")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("Length")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("Width")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("Phase")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("Lot")
        lresultItem.Tables("CoveredMarkItem").Columns.Remove("ItemTypeID")


        ' Same trimming for items that were not covered by any stock length.
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("Drawing")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("ParentMark")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("Mark")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("MarkItem")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("Length")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("Width")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("Phase")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("Lot")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("Item")
        lresultItem.Tables("UnCoveredMarkItem").Columns.Remove("ItemTypeID")


        ' rename the column name of the remaining items ItemListingID to ContractMarkPhaseLotItemID
        If NestSourceType = enuNestSourceType.PrelimListing Then
            ' Preliminary listings key items by a sequence, other sources by a contract mark item,
            ' so the shared ItemListingID column is renamed to the name the procedure reads for
            ' that source.
            lresultItem.Tables("CoveredMarkItem").Columns("ItemListingID").ColumnName = "SequenceID"
            lresultItem.Tables("UnCoveredMarkItem").Columns("ItemListingID").ColumnName = "SequenceID"
        Else
            lresultItem.Tables("CoveredMarkItem").Columns("ItemListingID").ColumnName = "ContractMarkPhaseLotItemID"
            lresultItem.Tables("UnCoveredMarkItem").Columns("ItemListingID").ColumnName = "ContractMarkPhaseLotItemID"
        End If


        ' nestingresult items 
        myTable = NestSettings.Tables(0).Copy
        ' Only the first settings table is used, and only its first row is filled below, so that
        ' row must exist.
        myTable.TableName = "NestingOptions"
        lresultItem.Tables.Add(myTable)
        ' These two columns are removed unconditionally and must be present; the following ones
        ' are removed only if they exist.
        lresultItem.Tables("NestingOptions").Columns.Remove("Name")
        lresultItem.Tables("NestingOptions").Columns.Remove("MillsValueChanged")
        If lresultItem.Tables("NestingOptions").Columns("NestingID") IsNot Nothing Then lresultItem.Tables("NestingOptions").Columns.Remove("NestingID")
        If lresultItem.Tables("NestingOptions").Columns("CreatedBy") IsNot Nothing Then lresultItem.Tables("NestingOptions").Columns.Remove("CreatedBy")
        If lresultItem.Tables("NestingOptions").Columns("CreatedOn") IsNot Nothing Then lresultItem.Tables("NestingOptions").Columns.Remove("CreatedOn")
        If lresultItem.Tables("NestingOptions").Columns("UpdatedBy") IsNot Nothing Then lresultItem.Tables("NestingOptions").Columns.Remove("UpdatedBy")
        If lresultItem.Tables("NestingOptions").Columns("UpdatedOn") IsNot Nothing Then lresultItem.Tables("NestingOptions").Columns.Remove("UpdatedOn")
        If lresultItem.Tables("NestingOptions").Columns("Version") IsNot Nothing Then lresultItem.Tables("NestingOptions").Columns.Remove("Version")
        If lresultItem.Tables("NestingOptions").Columns("System") IsNot Nothing Then lresultItem.Tables("NestingOptions").Columns.Remove("System")
        ' Missing option columns are added untyped, which makes them string columns, except
        ' DeliveryDate, which is added as Date. CreatePO and AllocateStock are added but not set
        ' here, so they keep the settings row's value or stay DBNull.
        If lresultItem.Tables("NestingOptions").Columns("ContractListingID") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("ContractListingID")
        If lresultItem.Tables("NestingOptions").Columns("ContractBatchID") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("ContractBatchID")
        If lresultItem.Tables("NestingOptions").Columns("ProductionWorkStationID") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("ProductionWorkStationID")
        If lresultItem.Tables("NestingOptions").Columns("MaterialSource") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("MaterialSource")
        If lresultItem.Tables("NestingOptions").Columns("PrelimAllocation") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("PrelimAllocation")
        If lresultItem.Tables("NestingOptions").Columns("UseFreeInventory") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("UseFreeInventory")
        If lresultItem.Tables("NestingOptions").Columns("UseFreePurchaseOrders") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("UseFreePurchaseOrders")
        If lresultItem.Tables("NestingOptions").Columns("CreatePO") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("CreatePO")
        If lresultItem.Tables("NestingOptions").Columns("AutoReleasePO") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("AutoReleasePO")
        If lresultItem.Tables("NestingOptions").Columns("AllocateStock") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("AllocateStock")
        If lresultItem.Tables("NestingOptions").Columns("EDIListingTypeID") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("EDIListingTypeID")
        If lresultItem.Tables("NestingOptions").Columns("UseSuppliers") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("UseSuppliers")
        If lresultItem.Tables("NestingOptions").Columns("UseMultipleSuppliers") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("UseMultipleSuppliers")
        If lresultItem.Tables("NestingOptions").Columns("RollingReferences") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("RollingReferences")
        If lresultItem.Tables("NestingOptions").Columns("UseCAM") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("UseCAM")
        If lresultItem.Tables("NestingOptions").Columns("UseDXF") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("UseDXF")
        If lresultItem.Tables("NestingOptions").Columns("DXFLocation") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("DXFLocation")
        If lresultItem.Tables("NestingOptions").Columns("POFacilityID") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("POFacilityID")
        If lresultItem.Tables("NestingOptions").Columns("DeliveryLocationID") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("DeliveryLocationID")
        If lresultItem.Tables("NestingOptions").Columns("DeliveryDate") Is Nothing Then lresultItem.Tables("NestingOptions").Columns.Add("DeliveryDate", GetType(Date))

        lresultItem.Tables("NestingOptions").Rows(0).Item("ContractListingID") = ContractListingID
        lresultItem.Tables("NestingOptions").Rows(0).Item("ContractBatchID") = ContractBatchID
        lresultItem.Tables("NestingOptions").Rows(0).Item("ProductionWorkStationID") = ProductionWorkStationID
        lresultItem.Tables("NestingOptions").Rows(0).Item("MaterialSource") = MaterialSource
        lresultItem.Tables("NestingOptions").Rows(0).Item("PrelimAllocation") = PrelimAllocation
        lresultItem.Tables("NestingOptions").Rows(0).Item("UseFreeInventory") = UseFreeInventory
        lresultItem.Tables("NestingOptions").Rows(0).Item("UseFreePurchaseOrders") = UseFreePurchaseOrders
        lresultItem.Tables("NestingOptions").Rows(0).Item("AutoReleasePO") = AutoReleasePO
        lresultItem.Tables("NestingOptions").Rows(0).Item("EDIListingTypeID") = EDIListingTypeID
        lresultItem.Tables("NestingOptions").Rows(0).Item("UseSuppliers") = UseSuppliers
        lresultItem.Tables("NestingOptions").Rows(0).Item("UseMultipleSuppliers") = UseMultipleSuppliers
        lresultItem.Tables("NestingOptions").Rows(0).Item("UseCAM") = UseCAM
        lresultItem.Tables("NestingOptions").Rows(0).Item("UseDXF") = UseDXF
        lresultItem.Tables("NestingOptions").Rows(0).Item("DXFLocation") = DXFLocation
        lresultItem.Tables("NestingOptions").Rows(0).Item("POFacilityID") = FacilityID
        ' A location ID of zero or less and a missing delivery date leave those fields DBNull, or
        ' whatever the settings row already held.
        If DeliveryLocationID > 0 Then
            lresultItem.Tables("NestingOptions").Rows(0).Item("DeliveryLocationID") = DeliveryLocationID
        End If
        If DeliveryDate.HasValue Then
            lresultItem.Tables("NestingOptions").Rows(0).Item("DeliveryDate") = DeliveryDate.Value
        End If

        ' add savednestname to view and NestingResults table as well
        lresultItem.Tables("NestingOptions").Columns.Add("SavedNestName")
        ' These two columns are added without a presence check, so the settings table must not
        ' already contain them or Columns.Add throws.
        lresultItem.Tables("NestingOptions").Columns.Add("SavedNestDescription")
        lresultItem.Tables("NestingOptions").Rows(0).Item("SavedNestName") = SavedNestName
        lresultItem.Tables("NestingOptions").Rows(0).Item("SavedNestDescription") = SavedNestDescription

        ' Only when MaterialSource is 2 is the RollingReferences table, which must then exist in
        ' the result items, serialised to XML and stored in one settings field. It is copied into
        ' a new DataSet because a table cannot belong to two datasets.
        If MaterialSource = 2 Then
            ldstRollingReferences = New DataSet()
            ldstRollingReferences.Tables.Add(lresultItem.Tables("RollingReferences").Copy)
            lresultItem.Tables("NestingOptions").Rows(0).Item("RollingReferences") = ldstRollingReferences.GetXml
        End If

        ' The three required-item tables are copied in by name; the result items must not already
        ' hold tables with these names, or Tables.Add throws.
        myTable = RequiredItems.Tables("RequiredItems").Copy
        myTable.TableName = "RequiredItems"
        lresultItem.Tables.Add(myTable)
        myTable = RequiredItems.Tables("ItemSource").Copy
        myTable.TableName = "ItemSource"
        lresultItem.Tables.Add(myTable)
        myTable = RequiredItems.Tables("ItemLengths").Copy
        myTable.TableName = "ItemLengths"
        lresultItem.Tables.Add(myTable)


        ' The combined dataset and the inventory location list travel as two separate XML
        ' parameters.
        myDatabase = New Database("p_obj_contractnesting_Save", ConnectString, True)
        myDatabase.Add("@UserName", UserName)
        myDatabase.Add("@XML", lresultItem.GetXml)
        myDatabase.Add("@Mode", LicenceMode)
        myDatabase.Add("@InventoryLocations", InventorySourceDataSet.GetXml)

        '* RUN
        ' create the sales order, the purchase orders and the projects
        myResultDataset = CType(myDatabase.Execute(Database.ResultType.DataSet, False, True), DataSet)
        ' The first returned table is always treated as purchase orders. With exactly two tables
        ' the second is the nesting result; otherwise the second is the sales order and the third
        ' the nesting result, so a single table would fail on indexing.
        myResultDataset.Tables(0).TableName = "PurchaseOrders"


        ' exchnge the nest table
        If myResultDataset.Tables.Count = 2 Then
            myResultDataset.Tables(1).TableName = "NestingResult"
        Else
            ' Project, Sales Order
            myResultDataset.Tables(1).TableName = "SalesOrder"
            ' NestingResult
            myResultDataset.Tables(2).TableName = "NestingResult"
        End If


        Return myResultDataset
    End Function

    ''' <summary>
    ''' Copies seven pricing columns from each welded bar row into a new typed SourceItems table, so
    ''' the input rows must have those columns. Values convert to the column types on assignment.
    ''' The XML is sent with the licence mode, and the procedure's dataset is returned as is.
    ''' </summary>
    Public Function GetWeldedBarPriceUnit(ByVal WeldedBars As DataTable, ByVal pLicenceMode As Integer) As DataSet

        Dim myDataset As New DataSet
        Dim myRow As DataRow

        myDataset.Tables.Add("SourceItems")
        myDataset.Tables("SourceItems").Columns.Add("PriceUnitID", GetType(Int16))
        myDataset.Tables("SourceItems").Columns.Add("Length", GetType(Double))
        myDataset.Tables("SourceItems").Columns.Add("Weight", GetType(Double))
        myDataset.Tables("SourceItems").Columns.Add("Area", GetType(Double))
        myDataset.Tables("SourceItems").Columns.Add("Cost", GetType(Double))
        myDataset.Tables("SourceItems").Columns.Add("ContractCurrencyID", GetType(Integer))
        myDataset.Tables("SourceItems").Columns.Add("SupplierCurrencyID", GetType(Integer))

        For Each lrowItemRequired As DataRow In WeldedBars.Rows

            myRow = myDataset.Tables("SourceItems").NewRow()
            myRow("PriceUnitID") = lrowItemRequired("PriceUnitID")
            myRow("Length") = lrowItemRequired("Length")
            myRow("Weight") = lrowItemRequired("Weight")
            myRow("Area") = lrowItemRequired("Area")
            myRow("Cost") = lrowItemRequired("Cost")
            myRow("ContractCurrencyID") = lrowItemRequired("ContractCurrencyID")
            myRow("SupplierCurrencyID") = lrowItemRequired("SupplierCurrencyID")
            myDataset.Tables("SourceItems").Rows.Add(myRow)
        Next

        Dim myDatabase As New Database("p_obj_contractnesting_get_weldedbar_priceunit", ConnectString, True)
        myDatabase.Add("@UserName", UserName)
        myDatabase.Add("@XML", myDataset.GetXml)
        myDatabase.Add("@Mode", pLicenceMode)

        Return CType(myDatabase.Execute(Database.ResultType.DataSet, False, True), DataSet)

    End Function

    ''' <summary>
    ''' GetXml uses DataSetName as the root element and each TableName as the row element, so the
    ''' caller's dataset is renamed in place to produce the element names the procedure reads; the
    ''' renaming stays visible to the caller after the call.
    ''' </summary>
    Public Function GetNestedShapeData(ByVal NestedShapeIDs As DataSet) As DataSet


        NestedShapeIDs.DataSetName = "NewDataSet"
        NestedShapeIDs.Tables(0).TableName = "NestingResultItemDesign"

        Dim database As New Database("p_obj_nesting_getshapedata", ConnectString, True)

        database.Add("@username", UserName)
        database.Add("@XML", NestedShapeIDs.GetXml)

        Return CType(database.Execute(Database.ResultType.DataSet, False, True), DataSet)


    End Function

End Class

End Namespace
