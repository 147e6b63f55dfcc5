' Maps document distribution lists and their recipients onto stored procedures for the base
' business object, and adds one query that loads the recipients of a single list.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace DocumentManagement
Public Class DocumentDistributionList
    Inherits BaseBusinessObject

    ''' <summary>
    ''' All four table aliases are set, covering the list and its recipients along with their meta
    ''' tables; the import and export procedures stay empty.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "DocumentDistributionList"
        TableAlias2 = "DocumentDistributionList_Meta"
        TableAlias3 = "DocumentDistributionListRecipient"
        TableAlias4 = "DocumentDistributionListRecipient_Meta"


        TableAliasSearch = "DocumentDistributionList"

        StoredProcInsert = "p_obj_document_distribution_list_insert"
        StoredProcUpdate = "p_obj_document_distribution_list_update"
        StoredProcDelete = "p_obj_document_distribution_list_delete"
        StoredProcSearch = "p_obj_document_distribution_list_search"
        StoredProcGetByID = "p_obj_document_distribution_list_getbyid"
        StoredProcImport = ""
        StoredProcExport = ""
        StoredProcDeleteByID = "p_obj_document_distribution_list_deletebyid"
    End Sub

    ''' <summary>
    ''' Returns the recipients of one list by its ID, with DocumentDistributionList as the DataSet
    ''' name.
    ''' </summary>
    Public Function GetDocumentDistributionListRecipient(ByVal pintDistributionListID As Integer) As DataSet
        Dim lobjDataSet As DataSet
        Dim lobjDatabase As New Database("p_obj_document_distribution_list_getrecipient", ConnectString, True)
        lobjDatabase.Add("@username", UserName)
        lobjDatabase.Add("@id", pintDistributionListID)
        lobjDataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        lobjDataSet.DataSetName = "DocumentDistributionList"
        Return lobjDataSet
    End Function


End Class
End Namespace
