' Wraps the stored procedures that act on an estimate's subsections. They apply a subsection set
' to an estimate, copy a subsection, read its extras and item listings, move item listings into it
' and delete extras by name. Each method opens a Support.Database command for one procedure,
' passes the current user name first, adds its own parameters and executes it. The readers rename
' the first two returned tables and name the DataSet from TableAlias1, giving
' EstimateSubSectionObject.
Namespace Estimating
    Public Class EstimateSubSection
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "EstimateSubSection"
            ' Only the first two alias slots are used, and the rest are cleared to empty strings.
            Me.TableAlias2 = "EstimateSubSection_Meta"
            Me.TableAlias3 = ""
            Me.TableAlias4 = ""
            Me.TableAlias5 = ""
            Me.TableAlias6 = ""
            Me.TableAlias7 = ""
            Me.TableAlias8 = ""
            Me.TableAlias9 = ""
            Me.TableAlias10 = ""
            Me.TableAliasSearch = ""

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = "p_obj_estimate_subsection_insert"
            Me.StoredProcUpdate = "p_obj_estimate_subsection_update"
            Me.StoredProcDelete = "p_obj_estimate_subsection_delete"
            Me.StoredProcSearch = ""
            Me.StoredProcGetByID = "p_obj_estimate_subsection_getbyid"
            Me.StoredProcDeleteByID = "p_obj_estimate_subsection_deletebyid"

        End Sub
#End Region

        ''' <summary>
        ''' Applies a subsection set to an estimate; the procedure runs for effect and its scalar
        ''' result is ignored.
        ''' </summary>
        Public Sub AddSubsectionSet(ByVal tnEstimateID As Integer, ByVal tnSubsectionSetID As Integer)
            Dim objDB As New Support.Database("p_obj_estimate_subsection_set", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@EstimateID", tnEstimateID)
            objDB.Add("@SubsectionSetID", tnSubsectionSetID)
            objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End Sub

        ''' <summary>
        ''' Copies a source subsection into the estimate under a new name, quantity and description,
        ''' and returns the procedure's scalar through CInt. Quantity is a Double, so fractional
        ''' amounts pass through unchanged.
        ''' </summary>
        Public Function CopySubsection(ByVal tnEstimateID As Integer, ByVal tnSourceSubsectionID As Integer, ByVal tcTargetSubsectionName As String, ByVal tnQuantity As Double, ByVal tcDescription As String, ByVal tnUnitID As Integer, ByVal tnMergeSubsection As Byte) As Integer

            Dim objDB As New Support.Database("p_obj_estimate_subsection_copy", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@EstimateID", tnEstimateID)
            objDB.Add("@SourceSubsectionID", tnSourceSubsectionID)
            objDB.Add("@TargetSubsectionName", tcTargetSubsectionName)
            objDB.Add("@Quantity", tnQuantity)
            objDB.Add("@Description", tcDescription)
            ' A unit ID of 0 means @UnitID is left off the call entirely rather than sent as 0.
            If tnUnitID <> 0 Then objDB.Add("@UnitID", tnUnitID)
            ' The merge choice travels as a Byte, not a Boolean, so any value from 0 to 255
            ' reaches the procedure as given.
            objDB.Add("@MergeSubsection", tnMergeSubsection)
            Return CInt(objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True))

        End Function

        ''' <summary>
        ''' This follows the same shape as EstimateItemListing.GetExtras. It returns Nothing when
        ''' StoredProcGetByID is empty; otherwise the first two tables are renamed EstimateExtra and
        ''' EstimateExtra_Meta, so at least two result sets are required.
        ''' </summary>
        Public Overridable Function GetExtras(ByVal tintEntityID As Integer) As DataSet
            If Me.StoredProcGetByID = "" Then Return Nothing

            Dim objDB As New Support.Database("p_obj_estimate_subsection_get_extras", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintEntityID)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            objDataSet.Tables(0).TableName = "EstimateExtra"
            objDataSet.Tables(1).TableName = "EstimateExtra_Meta"
            Return objDataSet
        End Function

        Public Overridable Function GetItemListing(ByVal tintEntityID As Integer) As DataSet
            If Me.StoredProcGetByID = "" Then Return Nothing

            Dim objDB As New Support.Database("p_obj_estimate_subsection_get_itemlisting", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintEntityID)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            ' These are the same ItemListing table names that
            ' EstimateItemListing.GetItemListingByID_Lite uses, but under this class's DataSet
            ' name.
            objDataSet.Tables(0).TableName = "ItemListing"
            objDataSet.Tables(1).TableName = "ItemListing_Meta"
            Return objDataSet
        End Function

        ''' <summary>
        ''' This differs from GetItemListing only in the procedure called; the renamed tables and
        ''' the two-result-set requirement are identical.
        ''' </summary>
        Public Overridable Function GetItemListing_Lite(ByVal tintEntityID As Integer) As DataSet
            If Me.StoredProcGetByID = "" Then Return Nothing

            Dim objDB As New Support.Database("p_obj_estimate_subsection_get_itemlisting_Lite", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintEntityID)
            Dim objDataSet As DataSet
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            objDataSet.Tables(0).TableName = "ItemListing"
            objDataSet.Tables(1).TableName = "ItemListing_Meta"
            Return objDataSet
        End Function

        ''' <summary>
        ''' The XML string is passed through without parsing, so it must already be in the form the
        ''' item listing move procedure reads. This class calls an item listing procedure here, not
        ''' a subsection one.
        ''' </summary>
        Public Sub MoveToSubsection(ByVal pintEstimateSubsectionID As Integer, ByVal pstrXML As String)
            Dim objDB As New Support.Database("p_obj_estimate_itemlisting_move_to_subsection", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@EstimateSubsectionID", pintEstimateSubsectionID)
            objDB.Add("@XML", pstrXML)
            objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End Sub

        ''' <summary>
        ''' The extra name is sent exactly as given, with no trimming or case change in this code.
        ''' </summary>
        Public Sub DeleteItemExtras(ByVal EstimateSubsectionID As Integer, ByVal ExtraName As String)
            Dim objDB As New Support.Database("p_obj_estimate_subsection_delete_item_extras", Me.ConnectString, True)
            objDB.Add("@username", Me.UserName)
            objDB.Add("@EstimateSubsectionID", EstimateSubsectionID)
            objDB.Add("@ExtraName", ExtraName)
            objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End Sub


    End Class

End Namespace
