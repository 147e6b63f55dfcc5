Imports VelveTra.Base

Namespace Estimating

''' <summary>
''' Business object for estimate extras. No search procedure or search alias is set.
''' </summary>
Public Class EstimateExtra
    Inherits BaseBusinessObject

    ''' <summary>
    ''' Only the first two table aliases are named, for the extra rows and their metadata rows; the
    ''' other eight are set to empty strings, so no child tables are named for this object.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

		TableAlias1 = "EstimateExtra"
		TableAlias2 = "EstimateExtra_Meta"
		TableAlias3 = ""
		TableAlias4 = ""
		TableAlias5 = ""
		TableAlias6 = ""
		TableAlias7 = ""
		TableAlias8 = ""
		TableAlias9 = ""
		TableAlias10 = ""


		TableAliasSearch = ""


		StoredProcInsert = "p_obj_estimate_extra_insert"
		StoredProcUpdate = "p_obj_estimate_extra_update"
		StoredProcDelete = "p_obj_estimate_extra_delete"
		StoredProcSearch = ""
        StoredProcGetByID = "p_obj_estimate_extra_getbyid"
        StoredProcDeleteByID = "p_obj_estimate_extra_deletebyid"

    End Sub

    Sub AddExtraGroup(ByVal tnEstimateID As Integer, ByVal tnExtraGroupID As Integer, ByVal tnEstimateSubSectionID As Integer, ByVal tnItemListingID As Integer, ByVal tlFinalExtra As Boolean)

        Dim tDatabase As Support.Database

        tDatabase = New Support.Database("p_obj_estimate_extragroup_add", ConnectString)

        tDatabase.Add("@username", UserName)
        tDatabase.Add("@ExtraGroupID", tnExtraGroupID)
        tDatabase.Add("@EstimateID", tnEstimateID)
        tDatabase.Add("@EstimateSubSectionID", tnEstimateSubSectionID)
        tDatabase.Add("@ItemListingID", tnItemListingID)
        tDatabase.Add("@FinalExtra", tlFinalExtra)

        ' The call is run in scalar mode, but its result is thrown away.
        tDatabase.Execute(Support.Database.ResultType.Scalar)

	End Sub

	''' <summary>
	''' Copies extras from the source subsection to the target within one estimate. The scalar
	''' result is discarded.
	''' </summary>
	Sub SubSectionCopyExtra(ByVal tnEstimateID As Integer, ByVal tnSourceSubsectionID As Integer, ByVal tnTargetSubsectionID As Integer)

		Dim tDatabase As Support.Database

		tDatabase = New Support.Database("p_obj_estimate_subsection_copy_extras", ConnectString)

		tDatabase.Add("@username", UserName)
		tDatabase.Add("@EstimateID", tnEstimateID)
		tDatabase.Add("@SourceSubsectionID", tnSourceSubsectionID)
		tDatabase.Add("@TargetSubsectionID", tnTargetSubsectionID)

		tDatabase.Execute(Support.Database.ResultType.Scalar)

	End Sub

    ''' <summary>
    ''' The procedure must return at least one table. The first one is renamed ItemExtraRate.
    ''' </summary>
    Function GetItemExtraRates(ByVal ItemExtraRates As DataSet) As DataSet

        Dim tDatabase As Support.Database

        tDatabase = New Support.Database("p_obj_estimate_extra_get_item_rates", ConnectString)

        tDatabase.Add("@username", UserName)
        ' The whole input DataSet is turned into one string by GetXml and sent as @xml; the
        ' DataSet itself is not changed here.
        tDatabase.Add("@xml", ItemExtraRates.GetXml)

        Dim rst As DataSet = tDatabase.Execute
        ' Renaming the table gives it a fixed name, so callers can find the rates by the name
        ' ItemExtraRate instead of the default name the DataSet assigns.
        rst.Tables(0).TableName = "ItemExtraRate"

        Return rst

    End Function

End Class
End Namespace
