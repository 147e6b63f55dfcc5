' Provides the estimate business object. Its constructor fills the inherited table aliases and
' stored procedure names. Each other member builds a Support.Database call to one named stored
' procedure, adds the current UserName and its own arguments as named parameters, and executes it.
' Datasets go to the database as one XML string from GetXml. They come back as DataSets whose
' first table is often renamed so callers can find it by name. The CAD listing members all carry a
' caller-supplied session GUID, and the StruCadLite members reuse the insert and calculate
' procedures with different parameter sets.
Imports VelveTra.Base


Namespace Estimating

Public Class Estimate
	Inherits BaseBusinessObject


	''' <summary>
	''' Eight aliases name the estimate, enquiry, subsection and extra tables, each followed by its
	''' _Meta table, and TableAlias9 and TableAlias10 are set empty. TableAliasSearch equals
	''' TableAlias1, which StruCadLiteSearch relies on when it names its result.
	''' </summary>
	Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
		MyBase.New(tstrUserName, tstrConnectString)

		TableAlias1 = "Estimate"
		TableAlias2 = "Estimate_Meta"
		TableAlias3 = "EstimateEnquiry"
		TableAlias4 = "EstimateEnquiry_Meta"
		TableAlias5 = "EstimateSubSection"
		TableAlias6 = "EstimateSubSection_Meta"
		TableAlias7 = "EstimateExtra"
		TableAlias8 = "EstimateExtra_Meta"
		TableAlias9 = ""
		TableAlias10 = ""

		TableAliasSearch = "Estimate"


		StoredProcInsert = "p_obj_Estimate_insert"

		StoredProcUpdate = "p_obj_Estimate_update"

		StoredProcDelete = "p_obj_Estimate_delete"

		StoredProcSearch = "p_obj_Estimate_search"

		StoredProcGetByID = "p_obj_Estimate_getbyid"

		StoredProcDeleteByID = "p_obj_Estimate_deletebyid"

	End Sub

	Overrides Function GetByID(ByVal tintEntityID As Integer, Optional ByVal tblnCancelRecentlyUsed As Boolean = False, Optional ByVal strRunAsUser As String = "") As DataSet

		Return MyBase.GetByID(tintEntityID)

	End Function

	''' <summary>
	''' Creates an estimate through the alternate insert procedure rather than StoredProcInsert, and
	''' returns the procedure's scalar result converted to Integer. FacilityID is sent as 1 when the
	''' caller omits it; StruCadLiteInsert calls the same procedure with a different parameter set.
	''' </summary>
	Overloads Function Insert(ByVal tstrEstimateName As String, ByVal tintUsageEnabled As Short, _
		ByVal tintFittingsMode As Short, ByVal tintTemplateEstimateID As Integer, ByVal pEstimateDescription As String, Optional FacilityID As Integer = 1) As Integer

		Dim tDatabase As Support.Database


		tDatabase = New Support.Database("p_obj_estimate_insert_alt", ConnectString)

		tDatabase.Add("@UserName", UserName)
		tDatabase.Add("@Name", tstrEstimateName)
		tDatabase.Add("@UsageEnabled", tintUsageEnabled)
		tDatabase.Add("@FittingsMode", tintFittingsMode)
		tDatabase.Add("@TemplateEstimateID", tintTemplateEstimateID)
		tDatabase.Add("@Description", pEstimateDescription)
		tDatabase.Add("@FacilityID", FacilityID)


		Return tDatabase.Execute(Support.Database.ResultType.Scalar)

	End Function

	''' <summary>
	''' Sends the whole caller dataset as one XML string together with the estimate, CAD interface
	''' and session identifiers. It then names the first returned table EstimateCADListing, the same
	''' name CADListingGet gives its result, so callers read either result the same way. At least
	''' one result table is required; with none, Tables(0) throws.
	''' </summary>
	Function CADListingParse(ByVal tobjDataSet As DataSet, ByVal tnEstimateID As Integer, ByVal tnCadInterfaceID As Integer, ByVal SessionGUID As String) As DataSet


		Dim tDatabase As Support.Database

		Dim tobjReturnSet As DataSet

		tDatabase = New Support.Database("p_obj_estimate_cadlisting_parse", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@XML", tobjDataSet.GetXml)
		tDatabase.Add("@EstimateID", tnEstimateID)
		tDatabase.Add("@cadinterfaceid", tnCadInterfaceID)
		tDatabase.Add("@SessionGUID", SessionGUID)


		tobjReturnSet = tDatabase.Execute
		tobjReturnSet.Tables(0).TableName = "EstimateCADListing"

		Return tobjReturnSet


	End Function

	''' <summary>
	''' Reads back the CAD listing for an estimate and session and renames the first table as
	''' CADListingParse does, so it likewise needs at least one returned table.
	''' </summary>
	Function CADListingGet(ByVal tnEstimateID As Integer, ByVal SessionGUID As String) As DataSet


		Dim tDatabase As Support.Database

		Dim tobjReturnSet As DataSet

		tDatabase = New Support.Database("p_obj_estimate_cadlisting_get", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@ID", tnEstimateID)
		tDatabase.Add("@SessionGUID", SessionGUID)

		tobjReturnSet = tDatabase.Execute
		tobjReturnSet.Tables(0).TableName = "EstimateCADListing"

		Return tobjReturnSet


	End Function

	Sub CADListingDelete(ByVal tnEstimateID As Integer, ByVal SessionGUID As String, Optional ByVal tblnNewEstimate As Boolean = False)


		Dim tDatabase As Support.Database
		Dim tobjReturnSet As DataSet

		tDatabase = New Support.Database("p_obj_estimate_cadlisting_delete", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@ID", tnEstimateID)
		tDatabase.Add("@NewEstimate", tblnNewEstimate)
		tDatabase.Add("@SessionGUID", SessionGUID)

		tobjReturnSet = tDatabase.Execute

	End Sub
	''' <summary>
	''' Runs the plate logic procedure for the estimate and session and returns nothing to the
	''' caller.
	''' </summary>
	Sub CADListingPerformPlateLogic(ByVal tnEstimateID As Integer, ByVal SessionGUID As String)

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_cadlisting_plate_logic", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@ID", tnEstimateID)
		tDatabase.Add("@SessionGUID", SessionGUID)

		tDatabase.Execute()

	End Sub
	''' <summary>
	''' Sends the dataset as XML with the session GUID and a PersistCrossReferences value that
	''' defaults to 1. The dataset is only read here, and the scalar result is discarded.
	''' </summary>
	Sub CADListingLoad(ByRef tobjDataSet As DataSet, ByVal SessionGUID As String, Optional ByVal tintPersistCrossReferences As Integer = 1)

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_cadlisting_load", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@XML", tobjDataSet.GetXml)
		tDatabase.Add("@PersistCrossReferences", tintPersistCrossReferences)
		tDatabase.Add("@SessionGUID", SessionGUID)

		tDatabase.Execute(Support.Database.ResultType.Scalar)

	End Sub

	''' <summary>
	''' Calls the same load procedure as CADListingLoad but sends only the user, the XML and the
	''' session GUID, so no PersistCrossReferences value is passed from here.
	''' </summary>
	Sub CADListingCreateEstimate(ByVal tobjDataSet As DataSet, ByVal tstrName As String, _
			ByVal tintEstimateType As Integer, ByVal tblnFittingMode As Boolean, _
			ByVal tintLabourMatrix As Integer, ByVal SessionGUID As String)

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_cadlisting_load", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@XML", tobjDataSet.GetXml)
		tDatabase.Add("@SessionGUID", SessionGUID)

		tDatabase.Execute(Support.Database.ResultType.Scalar)

	End Sub

	''' <summary>
	''' Returns the procedure's dataset as it comes, with no table or dataset renaming.
	''' </summary>
	Function GetReviewPrices(ByVal tnEstimateID As Integer) As DataSet

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_get_review_unitprices", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", tnEstimateID)

		Return tDatabase.Execute

	End Function

	''' <summary>
	''' Runs the calculation procedure with only the user and estimate ID and returns its dataset;
	''' StruCadLiteCalculate calls the same procedure with extra parameters.
	''' </summary>
	Function Calculate(ByVal tnEstimateID As Integer) As DataSet

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_calculate", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", tnEstimateID)

		Return tDatabase.Execute

	End Function

	''' <summary>
	''' Returns the first row only when the summary procedure yields exactly one row. Zero rows, or
	''' two or more, both give Nothing, so callers must check for Nothing before reading columns.
	''' </summary>
	Function GetByID_Summary(ByVal tnEstimateID As Integer) As DataRow

		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet

		tDatabase = New Support.Database("p_obj_estimate_getbyid_summary", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", tnEstimateID)

		tobjDataSet = tDatabase.Execute

		If tobjDataSet.Tables(0).Rows.Count = 1 Then
			Return tobjDataSet.Tables(0).Rows(0)
		End If

		Return Nothing

	End Function

	''' <summary>
	''' The subsection ID is always sent, as 0 when the caller omits it.
	''' </summary>
	Function GetNestingInputs(ByVal tnEstimateID As Integer, Optional ByVal tintSubsectionID As Integer = 0) As DataSet

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_get_nesting_inputs", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", tnEstimateID)
		tDatabase.Add("@subsectionid", tintSubsectionID)

		Return tDatabase.Execute

	End Function

	Function GetNestingResults(ByVal tnEstimateID As Integer) As DataSet

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_get_nesting_results", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", tnEstimateID)

		Return tDatabase.Execute

	End Function

	Function StruCadLiteInsert(ByVal tstrEstimateName As String, _
	   ByVal tcXML As String, Optional ByVal tintTemplateEstimateID As Integer = 0) As Integer

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_insert_alt", ConnectString)

		tDatabase.Add("@UserName", UserName)
		tDatabase.Add("@Name", tstrEstimateName)
		tDatabase.Add("@UsageEnabled", 0)
		tDatabase.Add("@FittingsMode", 0)
		tDatabase.Add("@TemplateEstimateID", tintTemplateEstimateID)

		tDatabase.Add("@XML", tcXML)


		Return tDatabase.Execute(Support.Database.ResultType.Scalar)


	End Function

	Sub StruCadLiteCalculate(ByVal tnEstimateID As Integer, ByVal tcReviewPricesXML As String)


		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet

		tDatabase = New Support.Database("p_obj_estimate_calculate", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@id", tnEstimateID)
		tDatabase.Add("@PersistMaterialPrices", 1)
		tDatabase.Add("@p1", 4)
		tDatabase.Add("@CheckRatesXML", tcReviewPricesXML)


		tobjDataSet = tDatabase.Execute

	End Sub

	''' <summary>
	''' Runs the item listing calculation for the estimate and discards the scalar it returns.
	''' </summary>
	Sub StruCadLiteCalculateWeightAreaValue(ByVal tnEstimateID As Integer)

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_calculate_itemlisting_all", ConnectString)
		tDatabase.Add("@UserName", UserName)
		tDatabase.Add("@id", tnEstimateID)

		tDatabase.Execute(Support.Database.ResultType.Scalar)

	End Sub

	Function StruCadLiteSearch(ByVal tarrParameters() As Object) As DataSet

		' 0 - @rows
		' 1 - @id
		' 2 - @name

		Dim tDatabase As Support.Database
		Dim tobjDataSet As DataSet
		Dim tvarName As Object

		tDatabase = New Support.Database("p_obj_estimate_search_lite", ConnectString)

		'Call the username object
		tDatabase.Add("@username", UserName)

		' A DBNull entry leaves its parameter out of the call entirely. The array needs at least
		' three entries or indexing it throws.
		If Not IsDBNull(tarrParameters(0)) Then _
			tDatabase.Add("@rows", tarrParameters(0))

		If Not IsDBNull(tarrParameters(1)) Then _
			tDatabase.Add("@id", tarrParameters(1))

		If Not IsDBNull(tarrParameters(2)) Then
			tvarName = tarrParameters(2)
			' An empty name is replaced by "*": an entry of "" is sent as "*", while "Beam" is
			' sent unchanged. Len also gives 0 for Nothing, so Nothing is sent as "*" too.
			If Len(tvarName) = 0 Then tvarName = "*"
			tDatabase.Add("@name", tvarName)
		End If


		tobjDataSet = tDatabase.Execute

		' The dataset is named after TableAlias1. The first table is named after TableAliasSearch,
		' but only when a table came back and that alias is set; with both aliases "Estimate"
		' here, both names end up Estimate.
		tobjDataSet.DataSetName = TableAlias1

		If tobjDataSet.Tables.Count >= 1 And TableAliasSearch <> "" Then tobjDataSet.Tables(0).TableName = TableAliasSearch

		Return tobjDataSet

	End Function

	''' <summary>
	''' Fetches ID 0 through the base GetByID and searches its TableAlias2 metadata table for rows
	''' whose ColumnName is Name. It returns the first non-null Default as a string, or an empty
	''' string when no such row has one.
	''' </summary>
	Function GetNextEstimateName() As String

		Dim tobjDataSet As DataSet
		Dim tobjNameRow As DataRow
		Dim tobjNameRows() As DataRow

		tobjDataSet = MyBase.GetByID(0)

		tobjNameRows = tobjDataSet.Tables(TableAlias2).Select("[ColumnName] = 'Name'", "")

		If Not tobjNameRows Is Nothing Then
			For Each tobjNameRow In tobjNameRows
				If Not IsDBNull(tobjNameRow("Default")) Then
					Return CType(tobjNameRow("Default"), String)
				End If
			Next
		End If

		Return ""

	End Function

	''' <summary>
	''' Passes the source estimate ID, the new name and the dataset as XML to the save-as-new
	''' procedure, and returns its scalar as Integer.
	''' </summary>
	Public Function SaveAsNew(ByVal tstrEstimateName As String, ByVal tintEstimateID As Integer, ByVal tobjDataSet As DataSet) As Integer

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_saveasnew", ConnectString)

		tDatabase.Add("@UserName", UserName)
		tDatabase.Add("@id", tintEstimateID)
		tDatabase.Add("@Name", tstrEstimateName)
		tDatabase.Add("@XML", tobjDataSet.GetXml)

		Return tDatabase.Execute(Support.Database.ResultType.Scalar)


	End Function

	Public Sub RemoveItemsByFacility(ByVal EstimateAssemblyID As Integer, ByVal FacilityID As Integer)
		Dim oDatabase As Support.Database = New Support.Database("p_obj_estimate_remove_items_by_facility", ConnectString)
		oDatabase.Add("@username", UserName)
		oDatabase.Add("@ID", EstimateAssemblyID)
		oDatabase.Add("@FacilityID", FacilityID)
		Dim oReturnSet As DataSet = oDatabase.Execute
	End Sub

End Class

End Namespace
