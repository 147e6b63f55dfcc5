Imports VelveTra.Base
Imports VelveTra.Support

Namespace ContractManagement
''' <summary>
''' All functions relating to database connection and communication for ContractLotController
''' </summary>
''' <remarks></remarks>
Public Class ContractLot
    Inherits BaseBusinessObject
    ''' <summary>
    ''' Initialises ContractLot class parameters
    ''' </summary>
    ''' <param name="tstrUserName">Logged on username</param>
    ''' <param name="tstrConnectString">Database connection string</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = "ContractLot"
        Me.TableAlias2 = "ContractLot_Meta"
        ' Aliases 3 and 4 cover the per-employee lot dates handled in the region below.
        Me.TableAlias3 = "ContractLotDates"
        Me.TableAlias4 = "ContractLotDatesInfo"

        Me.TableAliasSearch = "ContractLot"

        ' As with bundles, only update and get-by-id have procedures here.
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = "p_obj_contract_lot_update"
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = "p_obj_contract_lot_getbyid"
        Me.StoredProcExport = ""
        Me.StoredProcImport = ""
        Me.StoredProcDeleteByID = ""

    End Sub

#Region "Lot Dates"
    ''' <summary>
    ''' Gets lot dates for login employee
    ''' </summary>
    ''' <returns>Dataset containing ordered list of lot dates to be done</returns>
    ''' <remarks></remarks>
    Public Function GetLotDates() As DataSet

        'create a database object
        Dim lobjDatabase As New Support.Database("p_obj_contract_lot_dates_get", Me.ConnectString)

        ' Only the user name is sent, so the lot dates returned are those of the logged-on
        ' employee.
        lobjDatabase.Add("@username", Me.UserName)

        'create the return dataset
        Dim lobjDataset As DataSet = lobjDatabase.Execute()

        'set the dataset name
        lobjDataset.DataSetName = "LotDatesObject"

        'set the name of the table in the dataset
        lobjDataset.Tables(0).TableName = "ContractLotUserDate"
        ' The procedure must return at least two result sets, or Tables(1) throws.
        lobjDataset.Tables(1).TableName = "ContractLotUserDateProcess" 'dates of lots that are in a process

        'return the dataset
        Return lobjDataset

    End Function
    ''' <summary>
    ''' Update new order for lot dates for employee
    ''' </summary>
    ''' <param name="dsDates">Ordered list of lot dates filtered per employee</param>
    ''' <remarks></remarks>
    Public Sub UpdateLotDates(ByVal dsDates As DataSet)

        'create a database object
        Dim lobjDatabase As New Support.Database("p_obj_contract_lot_dates_update", Me.ConnectString)

        lobjDatabase.Add("@username", Me.UserName)
        ' The caller's table names go into the XML unchanged, unlike the other XML methods, which
        ' rename table 0 first.
        lobjDatabase.Add("@xml", dsDates.GetXml)

        'run the update
        Dim lobjDataset As DataSet = lobjDatabase.Execute(VelveTra.Support.Database.ResultType.Scalar)

    End Sub
#End Region

End Class
End Namespace
