' Configures the estimate item fitting business object around the item listing fitting procedures.
' It has four table aliases and no search alias or search procedure. It adds one call that
' attaches a fitting group with a quantity to an item listing.
Imports VelveTra.Base

Namespace Estimating

Public Class EstimateItemFitting
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

		TableAlias1 = "EstimateItemFitting"
		TableAlias2 = "EstimateItemFitting_Meta"
		TableAlias3 = "EstimateItemFittingProcess"
		TableAlias4 = "EstimateItemFittingProcess_Meta"
		TableAlias5 = ""
		TableAlias6 = ""
		TableAlias7 = ""
		TableAlias8 = ""
		TableAlias9 = ""
		TableAlias10 = ""


		TableAliasSearch = ""


		StoredProcInsert = "p_obj_estimate_itemlisting_fitting_insert"
		StoredProcUpdate = "p_obj_estimate_itemlisting_fitting_update"
		StoredProcDelete = "p_obj_estimate_itemlisting_fitting_delete"
		StoredProcSearch = ""
        StoredProcGetByID = "p_obj_estimate_itemlisting_fitting_getbyid"
        StoredProcDeleteByID = "p_obj_estimate_itemlisting_fitting_deletebyid"

    End Sub

    ''' <summary>
    ''' Unlike EstimateAssemblyItemFitting.AddFittingGroup, this takes an item listing ID and
    ''' discards the scalar result, so callers get no success flag.
    ''' </summary>
    Sub AddFittingGroup(ByVal tnItemListingID As Integer, ByVal tnFittingGroupID As Integer, ByVal tnQuantity As Integer)

        Dim tDatabase As Support.Database

        tDatabase = New Support.Database("p_obj_estimate_fittinggroup_add", ConnectString)

        tDatabase.Add("@username", UserName)
        tDatabase.Add("@FittingGroupID", tnFittingGroupID)
        tDatabase.Add("@ItemListingID", tnItemListingID)
        tDatabase.Add("@Quantity", tnQuantity)

        tDatabase.Execute(Support.Database.ResultType.Scalar)


    End Sub

End Class
End Namespace
