' Wraps the stored procedures behind an estimate's item listings. These read a listing with its
' extras, fittings, usages, usage processes, supplier and assemblies, and write new listings,
' assemblies and extras. Every method builds a Support.Database command for one procedure, passes
' the current user name first, adds its own parameters and executes it against the base object's
' connection string. Each method that returns a DataSet renames the returned tables by hand so the
' rest of the program can find them by name. SaveAsNew, InsertExtras and DeleteExtras send rows as
' XML produced by DataSet.GetXml.
Imports System.Collections.Generic
Imports System.Linq

Namespace Estimating
    Public Class EstimateItemListing
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "ItemListing"
            ' Aliases are filled as data/_Meta pairs, and the unused slots are cleared to empty
            ' strings rather than left unset.
            Me.TableAlias2 = "ItemListing_Meta"
            Me.TableAlias3 = "EstimateItemUsageProcess"
            Me.TableAlias4 = "EstimateItemUsageProcess_Meta"
            Me.TableAlias5 = ""
            Me.TableAlias6 = ""
            Me.TableAlias7 = ""
            Me.TableAlias8 = ""
            Me.TableAlias9 = ""
            Me.TableAlias10 = ""
            Me.TableAliasSearch = ""

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_estimate_itemlisting_insert"
            Me.StoredProcUpdate = "p_obj_estimate_itemlisting_update"
            Me.StoredProcDelete = "p_obj_estimate_itemlisting_delete"
            Me.StoredProcSearch = ""
            Me.StoredProcGetByID = "p_obj_estimate_itemlisting_getbyid"
            Me.StoredProcDeleteByID = "p_obj_estimate_itemlisting_deletebyid"

        End Sub
#End Region

        ''' <summary>
        ''' Returns a listing's extras as a two-table DataSet. StoredProcGetByID is only checked
        ''' here, not called: if it has been cleared, Nothing comes back without touching the
        ''' database.
        ''' </summary>
        Public Overridable Function GetExtras(ByVal tintEntityID As Integer) As DataSet
            If Me.StoredProcGetByID = "" Then Return Nothing

            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_get_extras", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintEntityID)
            Dim objDataSet As DataSet
            ' The procedure must return at least two result sets, because renaming Tables(1)
            ' throws IndexOutOfRangeException otherwise. With the constructor's TableAlias1, the
            ' DataSet is named ItemListingObject.
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            objDataSet.Tables(0).TableName = "EstimateExtra"
            objDataSet.Tables(1).TableName = "EstimateExtra_Meta"
            Return objDataSet
        End Function

        Public Overridable Function GetItemFittings(ByVal tintEntityID As Integer) As DataSet
            If Me.StoredProcGetByID = "" Then Return Nothing

            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_get_fittings", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintEntityID)
            Dim objDataSet As DataSet
            ' This has the same guard and the same two-result-set requirement as GetExtras; only
            ' the table names differ, EstimateItemFitting and its _Meta table.
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            objDataSet.Tables(0).TableName = "EstimateItemFitting"
            objDataSet.Tables(1).TableName = "EstimateItemFitting_Meta"
            Return objDataSet
        End Function

        ''' <summary>
        ''' Returns the usages of an item at a facility, and FacilityID is 1 when the caller omits
        ''' it.
        ''' </summary>
        Public Function ItemGetItemUsages(ByVal tnItemID As Integer, Optional ByVal FacilityID As Integer = 1) As DataTable
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_getitemusages", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@ItemID", tnItemID)
            objDB.Add("@FacilityID", FacilityID)
            Dim dsUsage As DataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)

            ' Exactly one result set is accepted: zero result sets, or two, both give Nothing, so
            ' callers must handle a null table.
            If dsUsage.Tables.Count = 1 Then
                Return dsUsage.Tables(0)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Length and width are sent as Double values together with the usage and item IDs, and the
        ''' result follows the same one-result-set rule as ItemGetItemUsages.
        ''' </summary>
        Public Function GetItemUsageProcesses(ByVal tnItemUsageID As Integer, ByVal tnItemID As Integer, ByVal tnLength As Double, ByVal tnWidth As Double) As DataTable
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_getusageprocesses", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@ItemUsageID", tnItemUsageID)
            objDB.Add("@ItemID", tnItemID)
            objDB.Add("@Length", tnLength)
            objDB.Add("@Width", tnWidth)
            Dim dsUsage As DataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)

            If dsUsage.Tables.Count = 1 Then
                Return dsUsage.Tables(0)
            Else
                Return Nothing
            End If

        End Function

        Public Function ItemGetEstimateSupplier(ByVal tnItemID As Integer, ByVal tnEstimateSupplier As Byte, Optional ByVal FacilityID As Integer = 1) As DataRow
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_getsupplier", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@ItemID", tnItemID)
            objDB.Add("@EstimateSupplier", tnEstimateSupplier)
            objDB.Add("@FacilityID", FacilityID)
            Dim dsUsage As DataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)

            ' Only a unique row is returned: no rows, or two matching rows, both give Nothing.
            ' Tables(0) is read without checking Tables.Count, so a procedure that returns no
            ' result set throws here.
            If dsUsage.Tables(0).Rows.Count = 1 Then
                Return dsUsage.Tables(0).Rows(0)
            Else
                Return Nothing
            End If

        End Function

        Public Function GetFittingProperties(ByVal tnItemUsageID As Integer, ByVal tnLength As Double) As DataRow
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_getusagefittingpercentages", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@ItemUsageID", tnItemUsageID)
            objDB.Add("@Length", tnLength)
            Dim dsUsage As DataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)

            ' This uses the same single-row rule as ItemGetEstimateSupplier, keyed by usage ID and
            ' length.
            If dsUsage.Tables(0).Rows.Count = 1 Then
                Return dsUsage.Tables(0).Rows(0)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' This is a lighter read of one listing. It has the same guard and two-table shape as
        ''' GetExtras, with the tables named ItemListing and ItemListing_Meta to match TableAlias1
        ''' and TableAlias2.
        ''' </summary>
        Public Overridable Function GetItemListingByID_Lite(ByVal tintEntityID As Integer) As DataSet
            If Me.StoredProcGetByID = "" Then Return Nothing

            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_getbyid_lite", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintEntityID)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            objDataSet.Tables(0).TableName = "ItemListing"
            objDataSet.Tables(1).TableName = "ItemListing_Meta"
            Return objDataSet
        End Function

        Public Function SaveAsNew(ByVal tobjDataSet As DataSet) As Integer
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_saveasnew", Me.ConnectString, True)
            objDB.Add("@UserName", Me.UserName)
            ' GetXml writes the data only, without a schema, so the procedure receives plain rows
            ' under the DataSet's name. The scalar it returns is converted with CInt.
            objDB.Add("@XML", tobjDataSet.GetXml)
            Return CInt(objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True))
        End Function

        ''' <summary>
        ''' Adds an assembly under a subsection and returns the procedure's scalar as an Integer;
        ''' Quantity here is a whole number.
        ''' </summary>
        Public Function AddAssembly(ByVal EstimateSubsectionID As Integer, ByVal EstimateAssemblyID As Integer, ByVal Name As String, ByVal Description As String, ByVal Quantity As Integer) As Integer
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_assembly_add", Me.ConnectString, True)
            objDB.Add("@UserName", Me.UserName)
            objDB.Add("@EstimateSubsectionID", EstimateSubsectionID)
            objDB.Add("@EstimateAssemblyID", EstimateAssemblyID)
            objDB.Add("@Name", Name)
            objDB.Add("@Description", Description)
            objDB.Add("@Quantity", Quantity)
            Return CInt(objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True))
        End Function

        Public Function GetAssembly(ByVal ItemListingID As Integer) As DataSet
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_assembly_get", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@ItemListingID", ItemListingID)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            ' Only one table is renamed, so a single result set is enough, though the DataSet
            ' still takes the ItemListingObject name.
            objDataSet.Tables(0).TableName = "Assembly"
            Return objDataSet
        End Function

        ''' <summary>
        ''' Assemblies are updated by a GUID string rather than by the integer IDs that AddAssembly
        ''' takes, and the scalar result comes back through CInt.
        ''' </summary>
        Public Function UpdateAssembly(ByVal AssemblyGUID As String, ByVal AssemblyName As String, ByVal AssemblyDescription As String, ByVal AssemblyQuantity As Integer) As Integer
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_assembly_update", Me.ConnectString, True)
            objDB.Add("@UserName", Me.UserName)
            objDB.Add("@AssemblyGUID", AssemblyGUID)
            objDB.Add("@AssemblyName", AssemblyName)
            objDB.Add("@AssemblyDescription", AssemblyDescription)
            objDB.Add("@AssemblyQuantity", AssemblyQuantity)
            Return CInt(objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True))
        End Function

        ''' <summary>
        ''' Both arguments are changed in place. The caller's listing DataSet loses every column of
        ''' its first table except ItemListingID and ItemID, and the extras DataSet loses its
        ''' metadata table, so neither keeps its original shape afterwards.
        ''' </summary>
        Public Sub InsertExtras(ByVal ItemListingDataset As DataSet, ByVal NewItemExtra As DataSet)

            Dim x As Integer
            'Take read only fields out to stop errors
            For x = ItemListingDataset.Tables(0).Columns.Count - 1 To 0 Step -1
                ' Only Tables(0) is trimmed, so any other tables in the listing DataSet go into
                ' the XML unchanged.
                If ItemListingDataset.Tables(0).Columns(x).ColumnName <> "ItemListingID" And ItemListingDataset.Tables(0).Columns(x).ColumnName <> "ItemID" Then
                    ItemListingDataset.Tables(0).Columns.RemoveAt(x)
                End If
            Next

            ' DataTableCollection.Remove throws ArgumentException when no table of that name
            ' exists, so NewItemExtra must carry a metadata table, such as the one GetExtras
            ' returns.
            NewItemExtra.Tables.Remove("EstimateExtra_meta")

            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_insert_extras", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@xml", ItemListingDataset.GetXml)
            objDB.Add("@NewItemExtra", NewItemExtra.GetXml)
            ' The procedure runs for effect, and its scalar result is discarded.
            objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)

        End Sub

        Public Sub DeleteExtras(ByVal ItemListingDataset As DataSet)

            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_delete_extras", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            ' Unlike InsertExtras, no columns are trimmed, so the procedure sees every table and
            ' field the caller passes in.
            objDB.Add("@xml", ItemListingDataset.GetXml)
            objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)

        End Sub

    End Class

End Namespace
