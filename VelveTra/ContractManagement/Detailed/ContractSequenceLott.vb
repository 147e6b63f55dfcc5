Imports Microsoft.VisualBasic
Imports VelveTra.Base
Imports VelveTra.Support
Imports System.Data
Imports System.Xml

Namespace ContractManagement.Detailed
    ''' <summary>
    ''' Data access for sequence lots. Only the update and get-by-ID procedures are configured;
    ''' insert, delete and search are empty.
    ''' </summary>
    Public Class ContractSequenceLott
        Inherits BaseBusinessObject

        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.new(tstrUserName, tstrConnectString)

            ' Define Specific Variables
            TableAlias1 = "ContractSequenceLott"
            TableAlias2 = "ContractSequenceLott_Meta"
            TableAlias3 = ""
            TableAlias4 = ""
            TableAlias5 = ""
            TableAlias6 = ""
            TableAliasSearch = "ContractSequenceLott"

            StoredProcInsert = ""
            StoredProcUpdate = "p_obj_contract_sequencelott_updateex"
            StoredProcDelete = ""
            StoredProcSearch = ""
            StoredProcGetByID = "p_obj_contract_sequencelott_getbyid"
        End Sub

#Region "ContractSequenceLott"
        ''' <summary>Update UpdateEx Method</summary>
        ''' <param name="tobjDataSet">DataSet which holds the sequence lots</param>
        ''' <param name="tintContractListingID">ID of the parent ContractListing</param>
        Public Sub UpdateEx(ByVal tobjDataSet As Object, ByVal tintContractListingID As Integer)

            'If there is no update procedure then get out
            If StoredProcUpdate = "" Then
                ' With no update procedure configured, this returns silently instead of raising an
                ' error.
                Exit Sub
            End If

            'Define the object
            Dim objDatabase As New Database(StoredProcUpdate, ConnectString)

            'Set the Parameters
            objDatabase.Add("@UserName", UserName)
            objDatabase.Add("@ContractListingID", tintContractListingID)
            ' tobjDataSet is typed Object, so GetXml binds late. An argument without GetXml fails
            ' only at run time.
            objDatabase.Add("@XML", tobjDataSet.GetXml)

            'Execute the database command
            objDatabase.Execute(Database.ResultType.Scalar)

        End Sub
#End Region


    End Class
End Namespace
