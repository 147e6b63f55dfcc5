' Wraps item inventory stored procedures. The constructor sets the inventory tables and the
' update, search and lookup procedures on the base object. Each other method builds a Database
' command on the same connection string, adds the user name first and then its own parameters, and
' executes it. Some methods rename the returned DataSet so its XML root has a fixed name, and the
' batch methods send inventory selections as DataSet XML.
Imports System.Data.SqlClient
Imports VelveTra.Base
Imports VelveTra.Support
namespace Item
Public Class Inventory
    Inherits VelveTra.Base.BaseBusinessObject
#Region "Constructors"
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        TableAlias1 = "Inventory"
        TableAlias2 = "Inventory_Meta"
        TableAliasSearch = "Inventory"
        StoredProcUpdate = "p_obj_iteminventory_update"
        StoredProcSearch = "p_obj_iteminventory_search"
        StoredProcGetByID = "p_obj_iteminventory_getbyid"
    End Sub

    
    ''' <summary>
    ''' Fetches the transaction header for a transaction line and names the DataSet
    ''' ItemTransactionHeader, which becomes the root element when it is written as XML.
    ''' </summary>
    Public Function gettransactionpointer(ByVal ItemInventoryTransID As Integer) As DataSet
        Dim lobjdb As New Database("p_obj_iteminventory_trans_getparent", ConnectString)
        lobjdb.Add("@username", UserName)
        lobjdb.Add("@TransActionLineID", ItemInventoryTransID)
        Dim dstemp As DataSet = lobjdb.Execute(Database.ResultType.DataSet)
        dstemp.DataSetName = "ItemTransactionHeader"
        Return dstemp
    End Function

    ''' <summary>
    ''' The scalar result is discarded, and the method returns True whenever Execute completes; any
    ''' exception from Execute propagates rather than producing False.
    ''' </summary>
    Public Function releaselock(ByVal ItemInventoryTransID As Integer) As Boolean
        Dim lobjdb As New Database("p_obj_iteminventory_releaselock", ConnectString)
        lobjdb.Add("@username", UserName)
        lobjdb.Add("@TransactionLineID", ItemInventoryTransID)
        lobjdb.Execute(Database.ResultType.Scalar)
        Return True
    End Function
#End Region
    Public Function GetMarks(ByVal pPhaseID As Integer) As DataSet
        ' Any exception, including one from building the command, is caught and yields an empty
        ' DataSet with no tables, so an error and a phase with no marks look the same to callers.
        Try
            Dim lobjDatabase As New Database("p_obj_contract_detailedlisting_get_phase_marks", ConnectString)
            lobjDatabase.Add("@username", UserName)
            lobjDatabase.Add("@PhaseID", pPhaseID)
            Return lobjDatabase.Execute(Database.ResultType.DataSet)
        Catch ex As Exception
            Return New DataSet
        End Try


    End Function

    Public Overridable Function GetItemSupplier(ByVal tintItemID As Integer, ByVal tintSupplierID As Integer) As DataSet
        Dim lobjDatabase As New Database("p_obj_purchaseorder_getitemsupplier", connectstring)
        lobjDatabase.Add("@username", username)
        lobjDatabase.Add("@id", tintItemID)
        lobjDatabase.Add("@SupplierID", tintSupplierID)
        Dim ds As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet)
        ds.DataSetName = "ItemSupplierObject"
        Return ds
    End Function

    Public Function GetShape(ByVal ShapeID As Integer) As String

        Dim lobjDatabase As New Database("p_obj_ItemInventoryShape_getbyid", connectstring)
        lobjDatabase.Add("@username", username)
        lobjDatabase.Add("@ItemInventoryShapeID", ShapeID)
        Dim ds As DataSet
        ds = lobjDatabase.Execute(Database.ResultType.DataSet)
        ' Both checks are needed because the procedure may return no table or an empty one; either
        ' case yields Nothing instead of an index error.
        If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
            Return ds.Tables(0).Rows(0)("Shape")
        Else
            Return Nothing
        End If

    End Function

    Public Function GetAlternateInventory(ByVal ItemID As Integer, ByVal Length As Double, _
                                          ByVal Width As Double, ByVal IgnoreInventory As DataTable, _
                                          Optional ByVal FacilityID As Integer = 0) As DataSet

        Dim IgnoreInventoryXML As New DataSet
        IgnoreInventoryXML.DataSetName = "Inventory"
        ' Adding the table makes this DataSet its owner, so GetXml below wraps its rows in an
        ' Inventory root element; a table already owned by another DataSet makes Tables.Add throw.
        IgnoreInventoryXML.Tables.Add(IgnoreInventory)

        Dim lobjDatabase As New Database("p_obj_iteminventory_SearchAlternateItem", connectstring)
        lobjDatabase.Add("@username", username)
        ' Zero, the default, leaves the parameter off entirely rather than sending 0.
        If FacilityID <> 0 Then
            lobjDatabase.Add("@FacilityID", FacilityID)
        End If
        lobjDatabase.Add("@ItemID", ItemID)
        lobjDatabase.Add("@Length", Length)
        lobjDatabase.Add("@Width", Width)
        lobjDatabase.Add("@IgnoreInventory", IgnoreInventoryXML.GetXml())


        Dim ds As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet)
        ds.DataSetName = "ItemSupplierObject"
        Return ds
    End Function

    Public Sub BatchUpdatePricing(ByVal InventoryIDs As DataSet, ByVal changetype As Integer,
                                  ByVal changeValue As Double, ByVal changeDescription As String)

        Dim lobjDatabase As New Database("p_obj_ItemInventory_updatePricing", ConnectString)
        lobjDatabase.Add("@username", username)
        ' The inventory IDs are sent as the XML of the whole DataSet, and the execution result is
        ' not read.
        lobjDatabase.Add("@XML", InventoryIDs.GetXml())
        lobjDatabase.Add("@changetype", changetype)
        lobjDatabase.Add("@changeValue", changeValue)
        lobjDatabase.Add("@changeDescription", changeDescription)
        lobjDatabase.Execute(Database.ResultType.DataSet)

    End Sub

    Public Sub BatchUpdateItemProperties(ByVal InventoryIDs As DataSet, ByVal CEMark As String,
                                  ByVal CastReference As String, ByVal CountryOfOrigin As String)

        Dim lobjDatabase As New Database("p_obj_ItemInventory_BatchUpdate", ConnectString)
        lobjDatabase.Add("@username", username)
        lobjDatabase.Add("@XML", InventoryIDs.GetXml())

        ' Nothing leaves a property's parameter off, while an empty string is still sent for
        ' CEMark and CastReference.
        If CEMark IsNot Nothing Then
            lobjDatabase.Add("@CEMark", CEMark)
        End If
        If CastReference IsNot Nothing Then
            lobjDatabase.Add("@CastReference", CastReference)
        End If
        ' In Visual Basic, comparing with String.Empty treats Nothing as equal, so both Nothing
        ' and an empty CountryOfOrigin leave this parameter off.
        If CountryOfOrigin <> String.Empty Then
            lobjDatabase.Add("@CountryOfOrigin", CountryOfOrigin)
        End If


        lobjDatabase.Execute(Database.ResultType.DataSet)

    End Sub

End Class
End Namespace
