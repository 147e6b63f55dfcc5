' Sends preliminary nesting requests to stored procedures and returns their results as DataSets
' with named tables. Each method builds one Database call and adds the current user name first.
' Any DataSet input is turned into a single XML string with GetXml. The wizard methods rename the
' returned tables by position, so the procedure has to return its result sets in a fixed order.
' GetPrelimWizard also turns a facilities table and a comma-separated list of inventory location
' IDs into XML documents of their own before the call. The object keeps no state between calls
' beyond the user name and connection string given to the base constructor.
Imports System.Web.HttpContext
Imports CalveRex.UserOptions
Imports VelveTra.Support

Namespace ContractManagement.Preliminary
    Public Class ContractNesting
        Inherits Base.BaseBusinessObject

        ''' <summary>
        ''' Every alias and procedure property is set to an empty string. The methods below name
        ''' their procedures directly rather than using these base properties.
        ''' </summary>
        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)
            MyBase.TableAlias1 = ""
            MyBase.TableAlias2 = ""
            MyBase.TableAlias3 = ""
            MyBase.TableAlias4 = ""
            MyBase.TableAliasSearch = ""
            MyBase.StoredProcInsert = ""
            MyBase.StoredProcUpdate = ""
            MyBase.StoredProcDelete = ""
            MyBase.StoredProcSearch = ""
            MyBase.StoredProcGetByID = ""
        End Sub
        ''' <summary>
        ''' Older wizard query: the whole input DataSet goes to the procedure as one XML string,
        ''' together with the contract ID and four switches. Seven result sets are expected back.
        ''' </summary>
        Public Function GetPrelimWizard_Old(ByVal pDataSet As DataSet, ByVal pContractID As Integer, ByVal pShowStock As Boolean, ByVal pGetSupplier As Boolean, ByVal pGetMills As Boolean, ByVal pGetCutToLenght As Boolean) As DataSet

            Dim objDatabase As Database
            Dim objDataSet As DataSet

            objDatabase = New Database("p_obj_contractnesting_getprelimwizard_Old", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@XML", pDataSet.GetXml)
            objDatabase.Add("@ContractID", pContractID)
            ' In VB, CInt(True) is -1 and CInt(False) is 0, so Math.Abs turns each flag into 1 or
            ' 0 before it is sent. The next three flags are converted the same way.
            objDatabase.Add("@ShowStock", Math.Abs(CInt(pShowStock)))
            objDatabase.Add("@GetSupplier", Math.Abs(CInt(pGetSupplier)))
            objDatabase.Add("@GetMills", Math.Abs(CInt(pGetMills)))
            objDatabase.Add("@GetCutToLenght", Math.Abs(CInt(pGetCutToLenght)))


            ' The renames below are by position, so the procedure must return at least seven
            ' result sets in this order. A shorter result makes Tables(n) throw. If the set is
            ' later serialised with GetXml, these names become its element names.
            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objDataSet.Tables(0).TableName = "MarkItems"
            objDataSet.Tables(1).TableName = "Items"
            objDataSet.Tables(2).TableName = "ItemSuppliers"
            objDataSet.Tables(3).TableName = "ItemLengths"
            objDataSet.Tables(4).TableName = "PurchaseOrders"
            objDataSet.Tables(5).TableName = "Currency"
            objDataSet.Tables(6).TableName = "Price Unit"

            Return objDataSet

        End Function

        ''' <summary>
        ''' Sends a nesting allocation result back to the database with switches for creating
        ''' purchase orders, releasing them and allocating stock. Each switch is sent as 0 or 1 by
        ''' the same Abs(CInt) conversion. The returned DataSet keeps whatever table names the call
        ''' gives it.
        ''' </summary>
        Public Function AllocateandOrder(ByVal pID As Integer, ByVal pNestResultAllocation As DataSet, ByVal pCreatePO As Boolean,
                                         ByVal pAutoReleasePO As Boolean, ByVal pAllocateStock As Boolean) As DataSet


            Dim objDatabase As Database
            objDatabase = New Database("p_obj_contractnesting_allocate_and_order", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@id", pID)
            objDatabase.Add("@XML", pNestResultAllocation.GetXml)
            objDatabase.Add("@CreatePO", Math.Abs(CInt(pCreatePO)))
            objDatabase.Add("@AutoReleasePO", Math.Abs(CInt(pAutoReleasePO)))
            objDatabase.Add("@AllocateStock", Math.Abs(CInt(pAllocateStock)))

            Return objDatabase.Execute(Database.ResultType.DataSet, , True)

        End Function

        ''' <summary>
        ''' Newer wizard query. Besides the source items, it sends the facilities table and the
        ''' inventory location list as separate XML parameters, and maps the material source and
        ''' allocation mode before sending them.
        ''' </summary>
        Public Function GetPrelimWizard(ByVal SourceItems As DataSet, ByVal ContractID As Integer, ByVal BatchID As Integer, ByVal MaterialSource As Int16, ByVal PrelimAllocations As Int16, ByVal UseFreeInventory As Boolean, ByVal UseFreePurchaseOrders As Boolean, ByVal UseSuppliers As Boolean, ByVal Facilities As DataTable, ByVal POFacilityID As Int16, ByVal InventoryLookup As String, ByVal MillMinLength As Double, ByVal MillMaxLength As Double, ByVal MillLengthIncrement As Double) As DataSet
            Dim objDataSet As DataSet
            Dim InventoryLocations As New DataSet
            Dim InventoryLocationRow As DataRow

            Dim objFacilitiesDS As New DataSet
            ' A DataTable can belong to only one DataSet, so a copy is added here. Adding the
            ' caller's own table would fail if it already sits in another DataSet. The wrapper
            ' DataSet lets GetXml render the rows under the table name Facilities.
            Dim objTable As DataTable = Facilities.Copy
            objFacilitiesDS.Tables.Add(objTable)
            objFacilitiesDS.Tables(0).TableName = "Facilities"

            InventoryLocations.Tables.Add("InventoryLocations")
            InventoryLocations.Tables("InventoryLocations").Columns.Add("InventoryLocationID", GetType(Integer))
            ' Each comma-separated piece becomes one row; for example "3,7" gives rows 3 and 7.
            ' CInt throws on a piece that is not a number. An empty InventoryLookup splits into a
            ' single empty piece, so at least one ID is needed.
            For Each str As String In InventoryLookup.Split(",")
                InventoryLocationRow = InventoryLocations.Tables("InventoryLocations").NewRow
                InventoryLocationRow("InventoryLocationID") = CInt(str)
                InventoryLocations.Tables("InventoryLocations").Rows.Add(InventoryLocationRow)
            Next

            Dim objDatabase As Database
            objDatabase = New Database("p_obj_contractnesting_getprelimwizard", MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@ContractID", ContractID)
            objDatabase.Add("@BatchID", BatchID)
            ' IIf evaluates both branches and returns an Object, so the value is boxed whichever
            ' branch is chosen.
            objDatabase.Add("@MaterialSource", IIf(UseSuppliers = False, 4, MaterialSource)) 'Make suppliers material source id 4 if Use Suppliers is set to false
            ' Worked mapping: 1 is sent as 2, while 0 or any other value is sent as 0.
            objDatabase.Add("@PrelimAllocations", IIf(PrelimAllocations = 1, 2, 0)) 'If prelim allocation then travel to resource management pane. Else no allocation
            ' Unlike the 0/1 flags in the other two methods, these Booleans are passed
            ' unconverted.
            objDatabase.Add("@UseFreeInventory", UseFreeInventory)
            objDatabase.Add("@UseFreePurchaseOrders", UseFreePurchaseOrders)
            objDatabase.Add("@XML", SourceItems.GetXml)
            objDatabase.Add("@Facilities", objFacilitiesDS.GetXml)
            objDatabase.Add("@POFacilityID", POFacilityID)
            objDatabase.Add("@InventoryLocations", InventoryLocations.GetXml)
            objDatabase.Add("@MillMinLength", MillMinLength)
            objDatabase.Add("@MillMaxLength", MillMaxLength)
            objDatabase.Add("@MillLengthIncrement", MillLengthIncrement)


            ' Five result sets are expected in this order and renamed by position. Fewer make
            ' Tables(n) throw.
            objDataSet = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objDataSet.Tables(0).TableName = "RequiredItems"
            objDataSet.Tables(1).TableName = "ItemSource"
            objDataSet.Tables(2).TableName = "ItemLengths"
            objDataSet.Tables(3).TableName = "PurchaseOrders"
            objDataSet.Tables(4).TableName = "SourceItems"

            Return objDataSet
        End Function

    End Class

End Namespace
