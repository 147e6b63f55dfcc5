' Wraps the item usage procedures. It registers procedure names for insert, update, delete,
' search, get by ID, delete by ID, export and import with the base object. On top of those it adds
' batch calls that copy one usage onto another or create a new usage on an item from an existing
' one, plus a read of all usages for an item. The ten table aliases pair each usage table (items,
' processes, fittings and fitting percentages) with its _Meta companion.
Imports System
Imports System.Data

Namespace Estimating
    Public Class ItemUsage
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "ItemUsage"
            Me.TableAlias2 = "ItemUsage_Meta"
            Me.TableAlias3 = "ItemUsageItem"
            Me.TableAlias4 = "ItemUsageItem_Meta"
            Me.TableAlias5 = "ItemUsageProcess"
            Me.TableAlias6 = "ItemUsageProcess_Meta"
            Me.TableAlias7 = "ItemUsageFitting"
            Me.TableAlias8 = "ItemUsageFitting_Meta"
            Me.TableAlias9 = "ItemUsageFittingPercentage"
            Me.TableAlias10 = "ItemUsageFittingPercentage_Meta"
            ' Search results go under the Estimate alias rather than an ItemUsage one.
            Me.TableAliasSearch = "Estimate"

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_itemusage_insert"
            Me.StoredProcUpdate = "p_obj_itemusage_update"
            Me.StoredProcDelete = "p_obj_itemusage_delete"
            Me.StoredProcSearch = "p_obj_itemusage_search"
            Me.StoredProcGetByID = "p_obj_itemusage_getbyid"
            Me.StoredProcDeleteByID = "p_obj_itemusage_deletebyid"
            Me.StoredProcExport = "p_obj_itemusage_export"
            Me.StoredProcImport = "p_obj_itemusage_import"

        End Sub
#End Region

        ''' <summary>
        ''' Copies parts of the source usage onto the target, and each part is switched on or off by
        ''' its own flag.
        ''' </summary>
        Public Sub BatchUpdate_CopyUsage(ByVal tnTargetItemUsageID As Integer, ByVal tnSourceItemUsageID As Integer, ByVal pCopyLabour As Boolean, ByVal pCopyFittings As Boolean, ByVal pCopyFittingsPercentages As Boolean)

            ' Copying a usage onto itself is skipped without any database call and without an
            ' error, so the caller gets no signal that nothing happened.
            If tnTargetItemUsageID <> tnSourceItemUsageID Then
                Dim objDB As New Support.Database("p_obj_itemusage_batchupdate_copyusage", Me.ConnectString, True)

                objDB.Add("@username", Me.UserName)
                objDB.Add("@TargetItemUsageID", tnTargetItemUsageID)
                objDB.Add("@SourceItemUsageID", tnSourceItemUsageID)
                objDB.Add("@CopyLabour", pCopyLabour)
                objDB.Add("@CopyFittings", pCopyFittings)
                objDB.Add("@CopyFittingsPercentages", pCopyFittingsPercentages)

                objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
            End If

        End Sub

        ''' <summary>
        ''' Creates a usage named pUsageName on the target item, seeded from the source usage.
        ''' Unlike the copy, there is no guard, so every call reaches the procedure.
        ''' </summary>
        Public Sub BatchUpdate_CreateUsage(ByVal tnTargetItemID As Integer, ByVal tnSourceItemUsageID As Integer, ByVal pUsageName As String, ByVal pCreateLabour As Boolean, ByVal pCreateFittings As Boolean, ByVal pCreateFittingsPercentages As Boolean)

            Dim objDB As New Support.Database("p_obj_itemusage_batchupdate_createusage", Me.ConnectString, True)

            objDB.Add("@username", Me.UserName)
            objDB.Add("@TargetItemID", tnTargetItemID)
            objDB.Add("@SourceItemUsageID", tnSourceItemUsageID)
            objDB.Add("@UsageName", pUsageName)
            objDB.Add("@CreateLabour", pCreateLabour)
            objDB.Add("@CreateFittings", pCreateFittings)
            objDB.Add("@CreateFittingsPercentages", pCreateFittingsPercentages)

            ' The scalar result is discarded, so the new usage's ID is not returned to the caller.
            objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)


        End Sub

        Public Overridable Function GetByItemID(ByVal tintID As Integer) As DataSet
            Dim objDB As New Support.Database("p_obj_itemusage_getby_itemid", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintID)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            ' Only the DataSet name is set (ItemUsageObject), so the tables keep whatever names
            ' the execute call produces, not the aliases above.
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            Return objDataSet
        End Function

    End Class

End Namespace
