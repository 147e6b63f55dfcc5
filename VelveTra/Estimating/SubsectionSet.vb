' Configures the estimate subsection set business object. It assigns table aliases for the set,
' its items and their meta tables, plus one stored procedure name per operation, on the inherited
' base object. It also adds an export overload that runs the export procedure filtered by set type
' and returns the result as XML.
Namespace Estimating
Public Class SubsectionSet : Inherits VelveTra.Base.BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.new(tstrUserName, tstrConnectString)
        TableAlias1 = "EstimateSubsectionSet"
        TableAlias2 = "EstimateSubsectionSet_Meta"
		TableAlias3 = "EstimateSubsectionSetItem"
		TableAlias4 = "EstimateSubsectionSetItem_Meta"
		TableAliasSearch = "EstimateSubsectionSet"
        StoredProcInsert = "p_obj_estimatesubsectionset_insert"
        StoredProcUpdate = "p_obj_estimatesubsectionset_update"
        StoredProcDelete = "p_obj_estimatesubsectionset_delete"
        StoredProcSearch = "p_obj_estimatesubsectionset_search"
        StoredProcGetByID = "p_obj_estimatesubsectionset_getbyid"
        StoredProcImport = "p_obj_estimatesubsectionset_import"
        StoredProcExport = "p_obj_estimatesubsectionset_export"
		StoredProcDeleteByID = "p_obj_estimatesubsectionset_deletebyid"
		StoredProcImport = "p_obj_estimatesubsectionset_import"
        StoredProcExport = "p_obj_estimatesubsectionset_export"
    End Sub
    Public Overrides ReadOnly Property GetBusinessObjectName() As String
            Get
            Return "Subsection Set"
            End Get
        End Property
    Public Overloads Function Export(ByVal ptype As Integer) As String
        If StoredProcExport = "" Then
            Throw New Exception("This object does not support export functionality") 
        End If

        Dim lobjDatabase As New VelveTra.Support.Database(StoredProcExport, connectstring)
        lobjDatabase.Add("@username", username)
        lobjDatabase.Add("@SetTypeID", ptype)

        Return lobjDatabase.Execute(Support.Database.ResultType.Xml)
    End Function
End Class
End Namespace
