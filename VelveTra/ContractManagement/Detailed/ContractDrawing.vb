' Handles contract drawings through stored procedures. The constructor sets the drawing and
' revision table aliases and procedure names on the inherited members, and CopyDrawing sends a
' whole drawing data set to a save-as-new procedure.
Imports VelveTra.Base
Imports VelveTra.Support
Namespace ContractManagement.Detailed
Public Class ContractDrawing
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "ContractDrawing"
        TableAlias2 = "ContractDrawing_Meta"
        TableAlias3 = "ContractRevision"
        TableAlias4 = "ContractRevision_Meta"

        TableAliasSearch = "ContractDrawing"

        StoredProcInsert = "p_obj_contract_detailedlisting_drawing_insert"
        StoredProcUpdate = "p_obj_contract_detailedlisting_drawing_update"
        StoredProcDelete = "p_obj_contract_detailedlisting_drawing_delete"
        StoredProcDeleteByID = "p_obj_contract_detailedlisting_drawing_deletebyid"
        StoredProcSearch = ""
        StoredProcGetByID = "p_obj_contract_detailedlisting_drawing_getbyid"

    End Sub

    Public Function CopyDrawing(ByVal pobjDataSet As DataSet) As Integer
        Dim objDB As Database

        objDB = New Database("p_obj_contract_detailedlisting_drawing_save_as_new", ConnectString, True)

        objDB.Add("@username", UserName)
        objDB.Add("@XML", pobjDataSet.GetXml)

        Return CInt(objDB.Execute(Support.Database.ResultType.Scalar, False, True))

    End Function

End Class
End Namespace
