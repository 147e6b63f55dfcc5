' Reads and writes CAM records for contract items through stored procedures. GetLatest and the two
' check methods each build a Database call, run it for a data set, name that data set from
' TableAlias1 and pass it to RenameDataTables. The insert overloads serialize the caller's data
' set to XML and send it to the insert procedure. Every call passes UserName first.
Imports VelveTra.Base
Imports VelveTra.Support
Namespace ContractManagement.Detailed
Public Class ContractItemCAM
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "ContractItemCAM"
        TableAlias2 = "ContractItemCAM_Meta"

        TableAliasSearch = "ContractItemCAM"

        StoredProcInsert = "p_obj_contractitemcam_insert"
        StoredProcUpdate = "p_obj_contractitemcam_update"
        StoredProcDelete = "p_obj_contractitemcam_delete"
        StoredProcDeleteByID = "p_obj_contractitemcam_deletebyid"
        StoredProcSearch = ""
        StoredProcGetByID = "p_obj_contractitemcam_getbyid"

    End Sub

    Public Overridable Function GetLatest(ByVal ContractItemID As Integer, ByVal ProductionProcessID As Integer, ByVal WorkstationID As Integer, Optional ByVal NestedCAM As Boolean = False, Optional ByVal WorkOrderCAM As Boolean = False) As DataSet
        Dim objDB As Database
        Dim objDataset As DataSet

        objDB = New Database("p_obj_contractitemcam_getlatest", ConnectString, True)

        objDB.Add("@username", UserName)
        objDB.Add("@id", ContractItemID)
        objDB.Add("@ProductionProcessID", ProductionProcessID)
        objDB.Add("@WorkstationID", WorkstationID)
        objDB.Add("@NestedCAM", NestedCAM)
        objDB.Add("@WorkOrderCAM", WorkOrderCAM)

        objDataset = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

        ' This gives the name "ContractItemCAMObject" before RenameDataTables runs. The two check
        ' methods below use the same pairing.
        objDataset.DataSetName = Me.TableAlias1 & "Object"
        RenameDataTables(objDataset)

        Return objDataset

    End Function

    ''' <summary>
    ''' The three overloads share one insert procedure and discard its scalar result. They differ
    ''' only in which context they add: none, process and workstation, or the nested and work-order
    ''' flags.
    ''' </summary>
    Public Sub ContractItemCamInsert(ByRef pobjDS As DataSet)
        Dim objDB As Database

        objDB = New Database("p_obj_contractitemcam_insert", ConnectString, True)

        objDB.Add("@username", UserName)
        objDB.Add("@XML", pobjDS.GetXml)

        objDB.Execute(Support.Database.ResultType.Scalar, False, True)

    End Sub

    Public Sub ContractItemCamInsert(ByRef pobjDS As DataSet, ByVal ProductionProcessID As Integer, ByVal ProductionWorkStationID As Integer)
        Dim objDB As Database

        objDB = New Database("p_obj_contractitemcam_insert", ConnectString, True)

        objDB.Add("@username", UserName)
        objDB.Add("@ProductionProcessID", ProductionProcessID)
        objDB.Add("@WorkstationID", ProductionWorkStationID)
        objDB.Add("@XML", pobjDS.GetXml)

        objDB.Execute(Support.Database.ResultType.Scalar, False, True)

    End Sub

    Public Sub ContractItemCamInsert(ByRef pobjDS As DataSet, ByVal NestedCAM As Boolean, ByVal WorkOrderCAM As Boolean)
        Dim objDB As Database

        objDB = New Database("p_obj_contractitemcam_insert", ConnectString, True)

        objDB.Add("@username", UserName)
        objDB.Add("@NestedCAM", NestedCAM)
        objDB.Add("@WorkOrderCAM", WorkOrderCAM)
        objDB.Add("@XML", pobjDS.GetXml)

        objDB.Execute(Support.Database.ResultType.Scalar, False, True)

    End Sub

    Public Function CheckForNonMasterCAM(ByVal ContractItemID As Integer) As DataSet
        Dim objDB As Database
        Dim objDataset As DataSet

        objDB = New Database("p_obj_contractitemcam_getbyid", ConnectString, True)

        objDB.Add("@username", UserName)
        objDB.Add("@id", ContractItemID)
        objDB.Add("@MasterCAMOnly", 0)

        objDataset = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

        objDataset.DataSetName = Me.TableAlias1 & "Object"
        RenameDataTables(objDataset)

        Return objDataset

    End Function

    Public Function CheckForNonMasterCAMForContract(ByVal ContractID As Integer) As DataSet
        Dim objDB As Database
        Dim objDataset As DataSet

        objDB = New Database("p_obj_contract_detailedlisting_get_contractitemcam", ConnectString, True)

        objDB.Add("@username", UserName)
        objDB.Add("@ContractID", ContractID)
        objDB.Add("@NonMasterCAM", 1)

        objDataset = CType(objDB.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

        objDataset.DataSetName = Me.TableAlias1 & "Object"
        RenameDataTables(objDataset)

        Return objDataset

    End Function

End Class
End Namespace
