' Saves a preliminary sequence list by sending its XML, together with the owning contract listing
' ID, to the configured update procedure. The constructor configures only the update and get-by-id
' procedures.
Imports VelveTra.Support

Namespace ContractManagement.Preliminary
    ''' <summary>User fields enabled business class custom template</summary>
    Public Class ContractPrelimSequenceList
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            MyBase.TableAlias1 = "ContractPrelimSequenceList"
            MyBase.TableAlias2 = "ContractPrelimSequenceList_Meta"
            MyBase.TableAlias3 = ""
            MyBase.TableAlias4 = ""
            MyBase.TableAlias5 = ""
            MyBase.TableAlias6 = ""
            MyBase.TableAliasSearch = "ContractPrelimSequenceList"
            MyBase.StoredProcInsert = ""
            MyBase.StoredProcUpdate = "p_obj_contract_prelimsequencelist_updateex"
            MyBase.StoredProcDelete = ""
            MyBase.StoredProcSearch = ""
            MyBase.StoredProcGetByID = "p_obj_contract_prelimsequencelist_getbyid"

        End Sub

        'Dynamic Template - Update Procedures...
        Public Sub UpdateEx(ByVal tobjDataSet As Object, ByVal tintContractListingID As Integer)

            ' Nothing is sent when no update procedure is configured. Because tobjDataSet is typed
            ' Object, GetXml is late bound: any object with a GetXml method works, and one without
            ' it throws MissingMemberException at run time.
            If StoredProcUpdate = "" Then Exit Sub

            Dim objDatabase As Database = New Database(StoredProcUpdate, MyBase.ConnectString, True)
            objDatabase.Add("@UserName", MyBase.UserName)
            objDatabase.Add("@ContractListingID", tintContractListingID)
            objDatabase.Add("@XML", tobjDataSet.GetXml)
            objDatabase.Execute(Database.ResultType.Scalar, , True)

        End Sub


    End Class

End Namespace
