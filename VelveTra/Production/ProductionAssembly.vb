' Wraps the stored procedures behind production assembly transactions, on top of the
' BaseBusinessObject plumbing. The constructor sets the table aliases and standard procedure names
' on the base object. Each custom method builds a Database command with the current user name and
' an id, runs it, and either returns the DataSet or discards it. Mark lines are added to or
' removed from a transaction one at a time, and the current lines are read back with
' GetAssemblyLines. The user-field overrides point TableAlias1 at InventoryTransfer only for the
' length of the base call.
Option Explicit On 

Imports VelveTra.Base
Imports VelveTra.Support

Namespace Production
Public Class ProductionAssembly


    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        ' The aliases come in pairs, each table followed by its _Meta companion, for the
        ' production, outbound and inbound inventory records; TableAlias1 is the one the
        ' user-field overrides swap out.
        TableAlias1 = "ItemInventoryProduction"
        TableAlias2 = "ItemInventoryProduction_Meta"

        TableAlias3 = "ItemInventoryOut"
        TableAlias4 = "ItemInventoryOut_Meta"

        TableAlias5 = "ItemInventoryIn"
        TableAlias6 = "ItemInventoryIn_Meta"

        TableAliasSearch = "ItemInventoryTransfer"

        ' Standard insert, update, delete, search and get-by-id operations are routed to these
        ' procedure names, while the custom methods below name their procedures inline.
        StoredProcInsert = "p_obj_Production_Assembly_insert"
        StoredProcUpdate = "p_obj_Production_Assembly_update"
        StoredProcDelete = "p_obj_Production_Assembly_delete"
        StoredProcSearch = "p_obj_Production_Assembly_search"
        StoredProcGetByID = "p_obj_Production_Assembly_getbyid"
        StoredProcDeleteByID = "p_obj_production_assembly_deletebyid"

    End Sub

    Public Function GetMarks(ByVal pintContractID As Integer, Optional ByVal pintLocationID As Integer = -1, Optional ByVal pintPhaseID As Integer = -1, Optional ByVal pintLotID As Integer = -1) As DataSet
        Dim objDatabase As Database


        objDatabase = New Database("p_obj_production_assembly_get_marks", ConnectString, True)
        objDatabase.Add("@username", UserName)
        objDatabase.Add("@id", pintContractID)
        objDatabase.Add("@LocationID", pintLocationID)
        objDatabase.Add("@phaseid", pintPhaseID)
        objDatabase.Add("@lotid", pintLotID)
        GetMarks = objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Function

    Public Function GetLocations(ByVal pintContractID As Integer) As DataSet

        Dim objDatabase As Database

        objDatabase = New Database("p_obj_production_assembly_get_locations", ConnectString, True)
        objDatabase.Add("@username", UserName)
        objDatabase.Add("@id", pintContractID)
        GetLocations = objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Function

    Public Sub AddMarkToAssemble(ByVal pintTransactionID As Integer, ByVal pintMarkID As Integer, ByVal pdblQuantity As Double, ByVal pintSourceLocationID As Integer, ByVal pintTargetLocationID As Integer, ByVal pobjYardReference As Object, ByVal pobjTrackingNumber As Object, ByVal pintItemClassificationID As Integer,
                                                ByVal pintContractMarkPhaseLotID As Integer, ByVal pintCostCodeID As Integer)

        Dim objDatabase As Database

        objDatabase = New Database("p_obj_production_assembly_mark_add", ConnectString, True)
        objDatabase.Add("@username", UserName)
        objDatabase.Add("@id", pintTransactionID)

        objDatabase.Add("@markid", pintMarkID)
        objDatabase.Add("@Quantity", pdblQuantity)
        objDatabase.Add("@Sourcelocationid", pintSourceLocationID)
        objDatabase.Add("@ItemLocationID", pintTargetLocationID)

        objDatabase.Add("@CostCodeID", pintCostCodeID)

        ' The yard reference and tracking number are typed Object so callers can pass
        ' DBNull.Value; in that case the parameter is not added at all instead of being sent as
        ' null.
        If Not IsDBNull(pobjYardReference) Then
            objDatabase.Add("@YardReference", pobjYardReference)
        End If

        If Not IsDBNull(pobjTrackingNumber) Then objDatabase.Add("@TrackingNumber", pobjTrackingNumber)

        objDatabase.Add("@ItemClassificationID", pintItemClassificationID)
        objDatabase.Add("@ContractMarkPhaseLotID", pintContractMarkPhaseLotID)

        ' The returned DataSet is discarded, so callers reread the transaction through
        ' GetAssemblyLines to see the new line.
        objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Sub

    Public Function GetAssemblyLines(ByVal pintTransactionID As Integer) As DataSet

        Dim objDatabase As Database

        objDatabase = New Database("p_obj_production_assembly_get_lines", ConnectString, True)
        objDatabase.Add("@username", UserName)
        objDatabase.Add("@id", pintTransactionID)
        GetAssemblyLines = objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Function

    Public Sub DeleteMarkToAssemble(ByVal pintTransactionLineID As Integer)

        Dim objDatabase As Database

        objDatabase = New Database("p_obj_production_assembly_mark_delete", ConnectString, True)
        objDatabase.Add("@username", UserName)
        objDatabase.Add("@id", pintTransactionLineID)
        objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Sub

    Public Function GetCompletedContractListingInventory(ByVal pintContractListingID As Integer) As DataSet

        Dim objDatabase As Database

        objDatabase = New Database("p_obj_production_assembly_completed_contract_inventory", ConnectString, True)
        objDatabase.Add("@username", UserName)
        objDatabase.Add("@id", pintContractListingID)
        GetCompletedContractListingInventory = objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Function

    Public Overrides ReadOnly Property GetBusinessObjectName() As String
        Get
            Return "ProductionAssembly"
        End Get
    End Property

    Public Overrides Function GetUserFieldData(ByVal pIntID As Integer) As DataSet
        ' Switched to InventoryTransfer for the base lookup; the production alias is restored after
        ' the call returns.
        TableAlias1 = "InventoryTransfer"
        ' If the base call throws, the restoring assignment below is skipped and TableAlias1 keeps
        ' "InventoryTransfer" for later calls on this instance.
        GetUserFieldData = MyBase.GetUserFieldData(pIntID)
        TableAlias1 = "ItemInventoryProduction"
    End Function

    Public Overrides Function GetUserFields() As DataSet
        ' Same swap as GetUserFieldData, so the user-field definitions are read under the
        ' InventoryTransfer alias.
        TableAlias1 = "InventoryTransfer"
        GetUserFields = MyBase.GetUserFields()
        TableAlias1 = "ItemInventoryProduction"
    End Function

    Public Overrides Sub UpdateUserFieldData(ByVal tintEntityID As Integer, ByVal objDataSet As DataSet)
        ' The swap also applies to writes, so user-field data saved here goes under the same alias
        ' it was read from.
        TableAlias1 = "InventoryTransfer"
        MyBase.UpdateUserFieldData(tintEntityID, objDataSet)
        TableAlias1 = "ItemInventoryProduction"
    End Sub

    Public Overrides Sub UpdateUserFields(ByVal objDataSet As DataSet)
        ' Definitions are written under InventoryTransfer as well, which keeps them matched with
        ' the data read and saved by the overrides above.
        TableAlias1 = "InventoryTransfer"
        MyBase.UpdateUserFields(objDataSet)
        TableAlias1 = "ItemInventoryProduction"
    End Sub

End Class
End Namespace
