' Sets up the base object for enquiries with four table aliases and six stored procedures. It
' overrides insert and update so that the first row's notes go in a separate parameter beside the
' full XML. GetNextName reads the default for the Name column from the meta table.
' ChildEnquiriesWithAdjustedValues fetches child enquiries for one ID.
Namespace Estimating
    Public Class Enquiry
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString _
                        As String)

            MyBase.New(tstrUserName, tstrConnectString)

            TableAlias1 = "Enquiry"
            TableAlias2 = "Enquiry_Meta"
            TableAlias3 = "EstimateEnquiry"
            TableAlias4 = "ChildEnquiries"

            TableAliasSearch = "Enquiry"

            StoredProcInsert = "p_obj_enquiry_insert"
            StoredProcUpdate = "p_obj_enquiry_update"
            StoredProcDelete = "p_obj_enquiry_delete"
            StoredProcSearch = "p_obj_enquiry_search"
            StoredProcGetByID = "p_obj_enquiry_getbyid"
            StoredProcDeleteByID = "p_obj_enquiry_deletebyid"

        End Sub

        Public Overrides Function Insert(ByVal tobjDataSet As DataSet) As Integer

            ' With no insert procedure set, the function exits without assigning a value, so it
            ' returns 0.
            If StoredProcInsert = "" Then
                Exit Function
            End If

            Dim db As New Support.Database(StoredProcInsert, ConnectString, True)
            db.Add("@UserName", UserName)
            db.Add("@XML", tobjDataSet.GetXml)
            ' Notes comes from row 0 of table 0, so the set needs a table, a row and a Notes
            ' column. A DBNull note is sent as an empty string.
            db.Add("@Notes", IIf(IsDBNull(tobjDataSet.Tables(0).Rows(0)("Notes")) = False, tobjDataSet.Tables(0).Rows(0)("Notes"), ""))
            Return CType(db.Execute(Support.Database.ResultType.Scalar, False, True), Integer)

        End Function

        ''' <summary>
        ''' Parameter is Object, so GetXml and Tables are bound only at run time.
        ''' </summary>
        Public Overrides Sub Update(ByVal tobjDataSet As Object)

            If StoredProcUpdate = "" Then
                Exit Sub
            End If
            Dim db As New Support.Database(StoredProcUpdate, ConnectString, True)
            db.Add("@UserName", UserName)
            db.Add("@XML", tobjDataSet.GetXml)
            db.Add("@Notes", IIf(IsDBNull(tobjDataSet.Tables(0).Rows(0)("Notes")) = False, tobjDataSet.Tables(0).Rows(0)("Notes"), ""))
            db.Execute(Support.Database.ResultType.Scalar, False, True)

        End Sub

        Public Function GetNextName() As String

            ' Calls the base get-by-ID with ID 0 and searches the meta table named by TableAlias2.
            Dim DTMeta As DataSet = MyBase.GetByID(0, False, "")
            Dim DRMetas() As DataRow

            DRMetas = DTMeta.Tables(TableAlias2).Select("[ColumnName] = 'Name'", "")

            ' The first Name row whose Default is not DBNull supplies the result. Otherwise an
            ' empty string is returned.
            For Each DR As DataRow In DRMetas
                If IsDBNull(DR("Default")) = False Then
                    Return CType(DR("Default"), String)
                End If
            Next

            Return ""

        End Function

        Public Function ChildEnquiriesWithAdjustedValues(ByVal pID As Integer) As DataSet

            ' Unlike the base calls, this uses a fixed procedure name and returns the data set
            ' without renaming it.
            Dim db As New Support.Database("p_obj_enquiry_childenquiries_withadjustedvalues", ConnectString, True)
            db.Add("@UserName", UserName)
            db.Add("@ID", pID)
            Return CType(db.Execute(Support.Database.ResultType.DataSet, False, True), DataSet)

        End Function

    End Class
End Namespace
