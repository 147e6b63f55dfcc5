' Sets up access to contract items on the inherited business-object members: two table aliases and
' a single get-by-ID procedure. The class adds no methods of its own.
Imports VelveTra.Base
Imports VelveTra.Support
Namespace ContractManagement.Detailed
Public Class ContractItem
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "ContractItem"
        TableAlias2 = "ContractItem_Meta"

        TableAliasSearch = ""

        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDelete = ""
        StoredProcDeleteByID = ""
        StoredProcSearch = ""
        StoredProcGetByID = "p_obj_contract_detailedlisting_contractitem_getbyid"

    End Sub

End Class
End Namespace
