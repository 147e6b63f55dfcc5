' Drives the customer nesting workflow through two stored procedures, with no table aliases or
' standard procedure names configured. GetCustomerWizard packages the source items, a copy of the
' facilities table and the parsed inventory locations as separate XML documents. It maps some
' options before sending them and names five result tables by position. AllocateandOrder sends
' allocation data back as XML with its Boolean options converted to 0 or 1.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement.Customer

Public Class ContractNesting
    Inherits VelveTra.Base.BaseBusinessObject


    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = ""
        Me.TableAlias2 = ""
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAliasSearch = ""
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = ""
    End Sub

    ''' <summary>
    ''' The Boolean options are sent as integers rather than Booleans, and the procedure's DataSet
    ''' is returned as is.
    ''' </summary>
    Public Function AllocateandOrder(ByVal pID As Integer, ByVal pNestResultAllocation As DataSet, ByVal pCreatePO As Boolean, ByVal pAutoReleasePO As Boolean, ByVal pAllocateStock As Boolean, ByVal pMode As Integer) As DataSet
        Dim om As Database

        om = New Database("p_obj_contractnesting_allocate_and_order", Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@id", pID)
        om.Add("@XML", pNestResultAllocation.GetXml)
        ' CInt(True) is -1 in Visual Basic, so Math.Abs turns True into 1 and leaves False as 0.
        om.Add("@CreatePO", Math.Abs(CInt(pCreatePO)))
        om.Add("@AutoReleasePO", Math.Abs(CInt(pAutoReleasePO)))
        om.Add("@AllocateStock", Math.Abs(CInt(pAllocateStock)))
        om.Add("@Mode", pMode)
        Return om.Execute(Database.ResultType.DataSet, False, True)
    End Function

    ''' <summary>
    ''' The procedure must return at least five result sets, because the tables are renamed by
    ''' position.
    ''' </summary>
    Public Function GetCustomerWizard(ByVal SourceItems As DataSet, ByVal ContractID As Integer, ByVal BatchID As Integer, ByVal MaterialSource As Short, ByVal PrelimAllocations As Short, ByVal UseFreeInventory As Boolean, ByVal UseFreePurchaseOrders As Boolean, ByVal UseSuppliers As Boolean, ByVal Facilities As DataTable, ByVal POFacilityID As Short, ByVal InventoryLookup As String, ByVal MillMinLength As Double, ByVal MillMaxLength As Double, ByVal MillLengthIncrement As Double) As DataSet
        Dim saInventoryLocations() As String
        Dim strInventoryLocation As String
        Dim oLocationDataSet As DataSet = New DataSet
        Dim oFacilitiesDataset As DataSet
        Dim oFacilitiesDataTable As DataTable
        Dim om As Database
        Dim objXMLData As DataSet
        Dim objNewRow As DataRow

        oFacilitiesDataset = New DataSet
        ' The facilities table is copied because a DataTable can belong to only one DataSet, and
        ' adding the caller's own table would fail while it is still attached elsewhere.
        oFacilitiesDataTable = Facilities.Copy
        oFacilitiesDataset.Tables.Add(oFacilitiesDataTable)
        oFacilitiesDataset.Tables.Item(0).TableName = "Facilities"


        oLocationDataSet.Tables.Add("InventoryLocations")
        oLocationDataSet.Tables.Item("InventoryLocations").Columns.Add("InventoryLocationID", GetType(Integer))
        ' Each comma-separated piece becomes one integer row, so "3,7" yields rows 3 and 7. Every
        ' piece must convert with CInt, so a blank or non-numeric piece throws.
        saInventoryLocations = InventoryLookup.Split(",")
        For Each strInventoryLocation In saInventoryLocations
            objNewRow = oLocationDataSet.Tables.Item("InventoryLocations").NewRow
            objNewRow.Item("InventoryLocationID") = CInt(strInventoryLocation)
            oLocationDataSet.Tables.Item("InventoryLocations").Rows.Add(objNewRow)
        Next

        om = New Database("p_obj_contractnesting_getcustomerwizard", Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@ContractID", ContractID)
        om.Add("@BatchID", BatchID)
        ' When suppliers are not used, material source 4 is sent whatever MaterialSource holds;
        ' otherwise MaterialSource is passed through.
        om.Add("@MaterialSource", IIf(UseSuppliers = False, 4, MaterialSource))
        ' A PrelimAllocations of 1 is sent as 2, and any other value as 0.
        om.Add("@PrelimAllocations", IIf(PrelimAllocations = 1, 2, 0))
        om.Add("@UseFreeInventory", UseFreeInventory)
        om.Add("@UseFreePurchaseOrders", UseFreePurchaseOrders)
        om.Add("@XML", SourceItems.GetXml)
        om.Add("@Facilities", oFacilitiesDataset.GetXml)
        om.Add("@POFacilityID", POFacilityID)
        om.Add("@InventoryLocations", oLocationDataSet.GetXml)
        om.Add("@MillMinLength", MillMinLength)
        om.Add("@MillMaxLength", MillMaxLength)
        om.Add("@MillLengthIncrement", MillLengthIncrement)
        objXMLData = om.Execute(Database.ResultType.DataSet, False, True)

        objXMLData.Tables(0).TableName = "RequiredItems"
        objXMLData.Tables(1).TableName = "ItemSource"
        objXMLData.Tables(2).TableName = "ItemLengths"
        objXMLData.Tables(3).TableName = "PurchaseOrders"
        objXMLData.Tables(4).TableName = "SourceItems"

        Return objXMLData
    End Function

End Class

End Namespace
