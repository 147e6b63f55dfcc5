' Stores and removes nest results and reads and saves the nesting settings record. InsertItemNest
' and DeleteNest work on nest results keyed by source type and key. GetByID and Update go through
' the procedures named in the constructor. Setting ProductionWorkStationID above zero routes
' GetByID through GetByWorkstationID and stamps that ID into the saved row on Update.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Nesting
''' <summary>
''' Nest settings with an optional workstation override. ProductionWorkStationID and the cached
''' blade, end zone and gap values live on the instance, so they carry over from Update to the
''' next GetByID call.
''' </summary>
Public Class Nesting
    Inherits BaseBusinessObject
#Region " Class Member Declarations "
    Public ProductionWorkStationID As Integer
    ''' <summary>
    ''' Set only by an Update that had to add the workstation column. Cleared by the next
    ''' workstation GetByID, or by an Update whose data already has the column.
    ''' </summary>
    Public workstationvalueset As Boolean
    ''' <summary>
    ''' Declared Object so the cached cell keeps whatever it held, including DBNull.
    ''' </summary>
    Public workstationsawblade As Object
    Public workstationendzone As Object
    Public workstationAngleFillerGap As Object
#End Region
#Region " Methods "
    ''' <summary>
    ''' Delete and delete-by-ID run the same procedure.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "Nesting"
        TableAlias2 = "Nesting_Meta"

        TableAliasSearch = "NestingOption"

        StoredProcInsert = ""
        StoredProcUpdate = "p_obj_Nesting_update"
        StoredProcDelete = "p_obj_contractnesting_deletebyid"
        StoredProcDeleteByID = "p_obj_contractnesting_deletebyid"
        StoredProcSearch = ""
        StoredProcGetByID = "p_obj_Nesting_getbyid"
    End Sub
    ''' <summary>
    ''' Stores the DataSet's XML as the nest result of one source, identified by type, key, subkey
    ''' and item; the scalar returned is discarded.
    ''' </summary>
    Public Sub InsertItemNest(ByVal tobjDataSet As DataSet, ByVal tintSourceTypeID As Integer, ByVal tintSourceKey As Integer, ByVal tintSourceSubkey As Integer, ByVal tintItemID As Integer)
        ' Perform Requested Operation
        Dim objDatabase As New Database("p_obj_nest_insert_result", ConnectString, True)

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@XML", tobjDataSet.GetXml)
            .Add("@SourceTypeID", tintSourceTypeID)
            .Add("@SourceKey", tintSourceKey)
            .Add("@SourceSubKey", tintSourceSubkey)
            .Add("@ItemID", tintItemID)
            .Execute(Database.ResultType.Scalar, False, True)
        End With

    End Sub
    Public Function GetByWorkstationID(ByVal tintEntityID As Integer, ByVal tintWorkStationID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False) As DataSet

        Dim objDatabase As New Database(StoredProcGetByID, ConnectString, True)

        With objDatabase
            .Add("@username", UserName)
            .Add("@id", tintEntityID)
            .Add("@ProductionWorkStationID", tintWorkStationID)
            If tblnCancelRecentlyUsed Then
                .Add("@CancelRecentlyUsed", 1)
            End If
        End With

        ' Return information to Presentation Layer.
        GetByWorkstationID = objDatabase.Execute(Database.ResultType.DataSet, False, True)
        ' With TableAlias1 set to Nesting, this names the set NestingObject, the same name GetByID
        ' gives.
        GetByWorkstationID.DataSetName = TableAlias1 & "Object"
        RenameDataTables(GetByWorkstationID)

    End Function
    Public Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As DataSet
        ' The workstation path runs as UserName, ignoring strRunAsUser, and does not reach the
        ' empty-procedure check below.
        If ProductionWorkStationID > 0 Then
            Dim objDataSet As DataSet
            objDataSet = Me.GetByWorkstationID(tintEntityID, ProductionWorkStationID, tblnCancelRecentlyUsed)
            ' After an Update that had to add the workstation column, the values saved then
            ' replace those read back once, so the caller sees what it just saved. Row 0 must exist.
            If workstationvalueset Then
                objDataSet.Tables(0).Rows(0)("SawBladeThick") = workstationsawblade
                objDataSet.Tables(0).Rows(0)("GripEndZone") = workstationendzone
                objDataSet.Tables(0).Rows(0)("AngleFillerGap") = workstationAngleFillerGap
                workstationvalueset = False
            End If
            Return objDataSet
        End If
        If StoredProcGetByID = "" Then
            Throw New Exception("This object does not support GetByID functionality")
        End If
        ' An empty strRunAsUser falls back to the object's own user.
        If strRunAsUser = "" Then
            strRunAsUser = UserName
        End If
        ' Retrieve Requested Information
        Dim objDatabase As New Database(StoredProcGetByID, ConnectString, True)

        With objDatabase
            .Add("@username", strRunAsUser)
            .Add("@id", tintEntityID)
            If tblnCancelRecentlyUsed Then
                .Add("@CancelRecentlyUsed", 1)
            End If
        End With

        ' Return information to Presentation Layer.
        GetByID = objDatabase.Execute(Database.ResultType.DataSet, False, True)
        GetByID.DataSetName = TableAlias1 & "Object"
        RenameDataTables(GetByID)
    End Function
    Public Overridable Overloads Sub Update(ByVal tobjDataSet As Object)
        ' Row 0 of the first table is the record saved, and it must exist on either branch.
        If CType(tobjDataSet, DataSet).Tables(0).Columns.Contains("ProductionWorkStationID") Then
            CType(tobjDataSet, DataSet).Tables(0).Rows(0)("ProductionWorkstationID") = Me.ProductionWorkStationID
            workstationvalueset = False
        Else
            'add it
            CType(tobjDataSet, DataSet).Tables(0).Columns.Add("ProductionWorkstationID")
            ' A column added by name alone is String-typed, so the ID is stored as text; for
            ' example, 5 becomes "5".
            CType(tobjDataSet, DataSet).Tables(0).Rows(0)("ProductionWorkstationID") = Me.ProductionWorkStationID
            workstationvalueset = True
            ' The three values are cached before the base Update so that GetByID can restore them.
            ' The first table must have all three columns, or this throws.
            workstationsawblade = CType(tobjDataSet, DataSet).Tables(0).Rows(0)("SawBladeThick")
            workstationendzone = CType(tobjDataSet, DataSet).Tables(0).Rows(0)("GripEndZone")
            workstationAngleFillerGap = CType(tobjDataSet, DataSet).Tables(0).Rows(0)("AngleFillerGap")
        End If
        ' The workstation ID is written into the row before this call, so the base update receives
        ' it with the rest of the row.
        MyBase.Update(tobjDataSet)
    End Sub
    ''' <summary>
    ''' Takes only the source type and key, without the subkey and item that InsertItemNest also
    ''' sends.
    ''' </summary>
    Public Sub DeleteNest(ByVal tintSourceTypeID As Integer, ByVal tintSourceKey As Integer)
        ' Perform Requested Operation
        Dim objDatabase As New Database("p_obj_nest_delete_result", ConnectString, True)

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@SourceTypeID", tintSourceTypeID)
            .Add("@SourceKey", tintSourceKey)
            .Execute(Database.ResultType.Scalar, False, True)
        End With
    End Sub
#End Region
End Class
End Namespace
