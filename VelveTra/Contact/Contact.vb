' Contact business object: the constructor points the shared base class at the Contact and Address
' tables and procedures. Each extra method builds one stored procedure call with the current user
' name and returns or discards its result. GetMaxEmailSize and OutlookImport send contact data to
' the server as dataset XML.
Imports VelveTra.Support

Namespace Contact

    Public Class Contact
        Inherits VelveTra.Base.BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            TableAlias1 = "Contact"
            TableAlias2 = "Contact_Meta"
            TableAlias3 = "Address"
            TableAlias4 = "Address_Meta"
            TableAliasSearch = "Contact"

            StoredProcInsert = "p_obj_Contact_insert"
            StoredProcUpdate = "p_obj_Contact_update"
            StoredProcDelete = "p_obj_Contact_delete"
            StoredProcSearch = "p_obj_Contact_search"
            StoredProcGetByID = "p_obj_Contact_getbyid"
            StoredProcDeleteByID = "p_obj_contact_deletebyid"

        End Sub

#Region "Get Max Email Size"

        ''' <summary>
        ''' Sends the whole contact dataset as XML and returns the procedure's scalar result,
        ''' converted to Double.
        ''' </summary>
        Public Function GetMaxEmailSize(ByVal tobjContactDataSet As DataSet) As Double
            Dim xDP As New Database("p_obj_contact_get_emailsize", ConnectString, True)
            xDP.Add("@username", UserName)
            xDP.Add("@XML", tobjContactDataSet.GetXml)
            Return xDP.Execute(Database.ResultType.Scalar, , True)
        End Function

#End Region

#Region "Get Address Contact Picklist"
        ''' <summary>
        ''' This function is called from the attachments smart part
        ''' </summary>
        ''' <param name="CompanyID"></param>
        ''' <param name="AddressSourceTypeID"></param>
        ''' <param name="ContactsOnly"></param>
        ''' <returns></returns>
        ''' <remarks>Used to get special site contacts or addresses for a customer who are specified in the attachments smart part</remarks>
        Public Function GetAddressContactPickList(ByVal CompanyID As Integer, ByVal AddressSourceTypeID As Integer, ByVal ContactsOnly As Boolean) As DataSet
            ' CompanyID, AddressSourceTypeID and ContactsOnly are passed as @ID, @TypeID and
            ' @Contact, and the resulting dataset is returned unchanged.
            Dim DP As New Database("p_obj_contact_address_picklist", ConnectString, True)
            DP.Add("@username", UserName)
            DP.Add("@ID", CompanyID)
            DP.Add("@TypeID", AddressSourceTypeID)
            DP.Add("@Contact", ContactsOnly)
            Return DP.Execute(Database.ResultType.DataSet, , True)
        End Function
#End Region

#Region "Outlook Import"


        Public Sub OutlookImport(ByVal Contacts As DataSet, ByVal CompanyImportOption As Integer, ByVal AddressImportOption As Integer, ByVal ContactImportOption As Integer)
            Dim xDP As New Database("p_obj_contact_outlook_import", ConnectString, True)
            xDP.Add("@username", UserName)
            xDP.Add("@xml", Contacts.GetXml())
            xDP.Add("@companyoption", CompanyImportOption)
            xDP.Add("@addressoption", AddressImportOption)
            xDP.Add("@contactoption", ContactImportOption)

            xDP.Execute(Database.ResultType.Scalar, , True)
        End Sub

#End Region
    End Class


End Namespace
