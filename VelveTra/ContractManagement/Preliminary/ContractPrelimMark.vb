' Business object for preliminary marks and their sequences, set up through the base class's alias
' and procedure properties. GetByIDEx loads a mark within a given contract listing.
' UpdateItemStatus writes a status for the ID it is given. GetMarkStatus returns mark, sequence
' and purchase order tables linked by two DataRelations, so callers can walk from a mark to its
' sequences and on to their orders.
Imports VelveTra.Support

Namespace ContractManagement.Preliminary
    ''' <summary>User fields enabled business class custom template</summary>
    Public Class ContractPrelimMark
        Inherits Base.BaseBusinessObject

        Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            ' Aliases 1 to 4 pair the mark and sequence tables each with a _Meta table. Aliases 5
            ' and 6 and the search procedure are left empty.
            MyBase.TableAlias1 = "ContractPrelimMark"
            MyBase.TableAlias2 = "ContractPrelimMark_Meta"
            MyBase.TableAlias3 = "ContractPrelimMarkSequence"
            MyBase.TableAlias4 = "ContractPrelimMarkSequence_Meta"
            MyBase.TableAlias5 = ""
            MyBase.TableAlias6 = ""
            MyBase.TableAliasSearch = "ContractPrelimMark"
            MyBase.StoredProcInsert = "p_obj_contract_prelimmark_insert"
            MyBase.StoredProcUpdate = "p_obj_contract_prelimmark_update"
            MyBase.StoredProcDelete = "p_obj_contract_prelimmark_delete"
            MyBase.StoredProcSearch = ""
            MyBase.StoredProcGetByID = "p_obj_contract_prelimmark_getbyid"
            MyBase.StoredProcDeleteByID = "p_obj_contract_prelimmark_deletebyid"

        End Sub

        'Dynamic Template - Loading of main object

        Public Overridable Function GetByIDEx(ByVal tintContractListingItemID As Integer, ByVal tintContractListingID As Integer) As DataSet

            Dim objData As DataSet

            ' Returns Nothing without calling the database when no get-by-id procedure is
            ' configured. The constructor sets one, so this matters only if the property is
            ' changed.
            If StoredProcGetByID = "" Then Return Nothing

            Dim objDatabase As Database = New Database(StoredProcGetByID, MyBase.ConnectString, True)
            objDatabase.Add("@username", MyBase.UserName)
            objDatabase.Add("@id", tintContractListingItemID)
            objDatabase.Add("@contractlistingid", tintContractListingID)
            objData = objDatabase.Execute(Database.ResultType.DataSet, , True)
            ' The DataSet is named ContractPrelimMarkObject, which is also the root element if the
            ' set is serialised with GetXml. The name is set before RenameDataTables receives the
            ' set.
            objData.DataSetName = TableAlias1 & "Object"

            RenameDataTables(objData)

            Return objData

        End Function

        'BRM Mark Status Code

        Public Sub UpdateItemStatus(ByVal tintSequenceID As Integer, ByVal tintStatus As Integer)
            Dim objDatabase As New Database("p_obj_contract_prelimmark_updatestatus", MyBase.ConnectString, True)
            objDatabase.Add("@username", MyBase.UserName)
            objDatabase.Add("@id", tintSequenceID)
            objDatabase.Add("@statusid", tintStatus)
            ' The scalar result is discarded; the call is made only for its effect.
            objDatabase.Execute(Database.ResultType.Scalar, , True)
        End Sub

        Public Function GetMarkStatus(ByVal tintMarkID As Integer) As DataSet
            Dim objData As DataSet

            Dim objDatabase As Database = New Database("p_obj_contract_prelimlisting_mark_status", MyBase.ConnectString, True)
            objDatabase.Add("@username", MyBase.UserName)
            objDatabase.Add("@id", tintMarkID)
            objData = objDatabase.Execute(Database.ResultType.DataSet, , True)
            objData.Tables(0).TableName = "Mark"
            objData.Tables(1).TableName = "MarkSequence"
            objData.Tables(2).TableName = "MarkPurchaseOrder"

            ' createConstraints is False, so no unique or foreign-key constraints are added. A
            ' child row whose key has no parent is kept, and duplicate parent keys are not
            ' rejected. Both named columns must exist in the returned tables.
            objData.Relations.Add("MarkSequence", objData.Tables(0).Columns("ContractPrelimMarkID"), objData.Tables(1).Columns("ContractPrelimMarkID"), False)
            objData.Relations.Add("MarkPurchaseOrder", objData.Tables(1).Columns("SequenceID"), objData.Tables(2).Columns("SequenceID"), False)

            Return objData

        End Function

    End Class

End Namespace
