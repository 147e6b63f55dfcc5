' Contract business object: the constructor registers seven table aliases and the standard
' procedures with the shared base class. The other methods are thin wrappers, each building one
' stored procedure call, adding parameters and returning the result. Some read methods rename the
' returned tables so callers can look them up by name. UpdateContractPhases, Archive and UnArchive
' send ids or dataset XML. Most calls pass the current user name, but GetByIDLight sends only the
' contract id.
Imports VelveTra.Support

Namespace ContractManagement
#Region "Contract"

	Public Class Contract
		Inherits Base.BaseBusinessObject

		Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
			MyBase.New(tstrUserName, tstrConnectString)

			TableAlias1 = "Contract"
			TableAlias2 = "Contract_Meta"
			TableAlias3 = "ContractPhase"
			TableAlias4 = "ContractPhase_Meta"
			TableAlias5 = "ContractInvoiceSchedule"
			TableAlias6 = "ContractInvoiceSchedule_Meta"
            ' ContractInvoiceTotals gets no _Meta alias, unlike the other three tables.
            TableAlias7 = "ContractInvoiceTotals"
            TableAliasSearch = "Contract"

			StoredProcInsert = "p_obj_Contract_insert"
			StoredProcUpdate = "p_obj_Contract_update"
			StoredProcDelete = "p_obj_Contract_delete"
			StoredProcSearch = "p_obj_Contract_search"
			StoredProcGetByID = "p_obj_Contract_getbyid"
			StoredProcDeleteByID = "p_obj_Contract_deletebyid"

		End Sub

#Region "Get By ID - Light version"
        ''' <summary>
        ''' Minimum contract info, used by contract price change and contract copy
        ''' </summary>
        ''' <param name="pintContractID"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetByIDLight(ByVal pintContractID As Integer) As DataSet
            ' Unlike the other methods here, this call adds no @username parameter.
            Dim DP As New Database("p_sup_contract_getbyid", ConnectString, True)

            DP.Add("@id", pintContractID)

            GetByIDLight = DP.Execute(Database.ResultType.DataSet, , True)

            ' Tables are named by position, so the procedure must return at least four result sets
            ' in this order: contract, phases, invoice schedule, invoice totals. Fewer raises an
            ' index error.
            GetByIDLight.Tables(0).TableName = "Contract"
            GetByIDLight.Tables(1).TableName = "ContractPhase"
            GetByIDLight.Tables(2).TableName = "ContractInvoiceSchedule"
            GetByIDLight.Tables(3).TableName = "ContractInvoiceTotals"
        End Function
#End Region

#Region "Get ContractPhases"
        ''' <summary>
        ''' A contract must have at least one phase (Phase - 1) thus no change necessary.  
        ''' </summary>
        ''' <param name="pintContractID">ContractID</param>
        ''' <returns>All phases for a contract</returns>
        ''' <remarks>
        ''' This will get all the phases for the selected contract</remarks>
		Public Function GetContractPhases(ByVal pintContractID As Integer) As System.Data.DataSet
			Dim DP As New Support.Database("p_obj_contract_phase_getbyid", ConnectString, True)

            DP.Add("@username", UserName)
            DP.Add("@id", pintContractID)

			GetContractPhases = DP.Execute(Database.ResultType.DataSet, , True)
            ' Only the first result set is renamed; any others keep their default names.
            GetContractPhases.Tables(0).TableName = "ContractPhase"
		End Function

		Public Function UpdateContractPhases(ByVal pobjDataSet As DataSet) As Integer
			'Call update specific stored proc
			'(we made it specific as we think onstro stored proc will not work)
			Dim DP As New Support.Database("p_obj_contract_phase_update", ConnectString, True)

			DP.Add("@UserName", UserName)
			' The whole phase dataset goes as one XML parameter, and the scalar the procedure
			' returns becomes the Integer result.
			DP.Add("@XML", pobjDataSet.GetXml)

			UpdateContractPhases = DP.Execute(Database.ResultType.Scalar, , True)

		End Function
#End Region

#Region "Get Lots"
		Public Function GetContractLots(ByVal pintContractID As Integer) As System.Data.DataSet

			Dim xDP As New Support.Database("p_obj_contract_get_Lots", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@id", pintContractID)

			GetContractLots = xDP.Execute(Database.ResultType.DataSet, , True)

		End Function

		Public Function GetContractLots(ByVal pintContractID As Integer, ByVal pintPhaseID As Integer) As System.Data.DataSet

			Dim xDP As New Support.Database("p_obj_contract_get_Lots", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@id", pintContractID)
			xDP.Add("@PhaseID", pintPhaseID)

			GetContractLots = xDP.Execute(Database.ResultType.DataSet, , True)

		End Function
#End Region

#Region "Get Nest Results"
        Public Function GetContractNestResults(ByVal pintContractID As Integer) As System.Data.DataSet

            Dim xDP As New Support.Database("p_obj_contract_get_NestResult", ConnectString, True)

            xDP.Add("@username", UserName)
            xDP.Add("@id", pintContractID)

            GetContractNestResults = xDP.Execute(Database.ResultType.DataSet, , True)

        End Function
#End Region

#Region "Get Batches"
        Public Function GetContractBatches(ByVal pintContractID As Integer) As System.Data.DataSet

            Dim xDP As New Support.Database("p_obj_contract_get_Batches", ConnectString, True)

            xDP.Add("@username", UserName)
            xDP.Add("@id", pintContractID)

            GetContractBatches = xDP.Execute(Database.ResultType.DataSet, , True)

        End Function
#End Region

		Public Function GetContractMarkPhaseLotMarks(ByVal pintContractID As Integer, ByVal pintPhaseID As Integer, ByVal pintLotID As Integer) As System.Data.DataSet

			Dim xDP As New Support.Database("p_obj_contract_detailedlisting_get_contractMarkPhaseLotMarks", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@id", pintContractID)
			xDP.Add("@PhaseID", pintPhaseID)
			xDP.Add("@LotID", pintLotID)

			GetContractMarkPhaseLotMarks = xDP.Execute(Database.ResultType.DataSet, , True)

        End Function

		Public Function CheckPhaseHasMarks(ByVal pintPhaseID As Integer) As Boolean

			Dim xDP As New Support.Database("p_obj_contract_phase_hasmarks", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@PhaseID", pintPhaseID)

			Dim xDS As DataSet = xDP.Execute(Database.ResultType.DataSet, , True)
			' AndAlso stops at the first false test, so an empty result returns False instead of
			' indexing a missing row. The result is True only when HasLines in the first row
			' equals 1.
			If xDS.Tables.Count > 0 AndAlso xDS.Tables(0).Rows.Count > 0 _
			   AndAlso xDS.Tables(0).Rows(0)("HasLines") = 1 Then
				Return True
			Else
				Return False
			End If

		End Function

		Public Function GetContractMarkPhaseLotMarkItems(ByVal pintContractID As Integer, ByVal pintPhaseID As Integer, ByVal pintLotID As Integer) As System.Data.DataSet

			Dim xDP As New Support.Database("p_obj_contract_detailedlisting_get_contractMarkPhaseLotMarkItems", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@id", pintContractID)
			xDP.Add("@PhaseID", pintPhaseID)
			xDP.Add("@LotID", pintLotID)

			GetContractMarkPhaseLotMarkItems = xDP.Execute(Database.ResultType.DataSet, , True)

		End Function

		Public Function GetContractChildItems(ByVal pintContractID As Integer) As System.Data.DataSet
			Dim xDP As New Support.Database("p_obj_contract_getchildobject_ids", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@ContractID", pintContractID)

			GetContractChildItems = xDP.Execute(Database.ResultType.DataSet, , True)
		End Function

		Public Function GetContractReports(ByVal pintModuleID As Integer, ByVal pintContractID As Integer, ByVal pBlnMyReports As Boolean) As DataSet
			Dim xDP As New Support.Database("p_obj_contract_getreports", ConnectString, True)
			xDP.Add("@username", UserName)
			xDP.Add("@ModuleID", pintModuleID)
			xDP.Add("@ContractID", pintContractID)
			xDP.Add("@MyReports", pBlnMyReports)
			Return CType(xDP.Execute(Database.ResultType.DataSet, , True), DataSet)
		End Function

		Public Function GetContractReportsModules(ByVal pintContractID As Integer, ByVal pBlnMyReports As Boolean) As DataSet
			Dim xDP As New Support.Database("p_obj_contract_getreportmodules", ConnectString, True)
			xDP.Add("@username", UserName)
			xDP.Add("@ContractID", pintContractID)
			xDP.Add("@MyReports", pBlnMyReports)
			Return CType(xDP.Execute(Database.ResultType.DataSet, , True), DataSet)
		End Function

		''' <summary>
		''' The check result is returned as a DataSet for the caller to read; Archive does not run
		''' this check itself.
		''' </summary>
		Public Function CheckIfCanArchive(ByVal pintContractID As Integer) As DataSet

			Dim xDP As New Support.Database("p_obj_contract_archive_checkcanarchive", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@ID", pintContractID)

			CheckIfCanArchive = xDP.Execute(Database.ResultType.DataSet, , True)

		End Function

		''' <summary>
		''' Archive and UnArchive differ only in the procedure name, and both discard the scalar
		''' result.
		''' </summary>
		Public Sub Archive(ByVal pintContractID As Integer)
			Dim xDP As New Support.Database("p_obj_contract_archive", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@ID", pintContractID)

			xDP.Execute(Database.ResultType.Scalar, , True)

		End Sub

		Public Sub UnArchive(ByVal pintContractID As Integer)
			Dim xDP As New Support.Database("p_obj_contract_unarchive", ConnectString, True)

			xDP.Add("@username", UserName)
			xDP.Add("@ID", pintContractID)

			xDP.Execute(Database.ResultType.Scalar, , True)

		End Sub

	End Class

#End Region

End Namespace
