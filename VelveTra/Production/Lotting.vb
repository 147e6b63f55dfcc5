' Reads a contract listing's marks in three groups (unlotted, lotted and released) and changes
' them through stored procedures. Each read method passes the contract listing ID as @id and names
' the returned set ContractListing. LotMarks works on one contract mark and phase with a quantity
' and a lot. Unlotting, releasing and unreleasing take a transaction ID, and ReleaseAllMarks takes
' a whole listing. Only search and get-by-ID procedures are named for the inherited operations.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Production
Public Class Lotting
    Inherits BaseBusinessObject
#Region " Methods "
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = "ProductionLotting"
        TableAlias2 = "ProductionLotting_Meta"
        TableAlias3 = ""
        TableAlias4 = ""
        TableAliasSearch = "ProductionLotting"

        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDelete = ""

        StoredProcSearch = "p_obj_production_lotting_search"
        StoredProcGetByID = "p_obj_production_lotting_getbyid"

        StoredProcExport = ""
        StoredProcImport = ""
        StoredProcDeleteByID = ""

    End Sub
    Public Overridable Function GetUnlottedMarks(ByVal tintContractListingID As Integer) As DataSet

        Dim objDatabase As New Database("p_obj_production_lotting_get_unlotted_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@id", tintContractListingID)
        End With

        ' Return information to Presentation Layer.
        GetUnlottedMarks = objDatabase.Execute(Database.ResultType.DataSet, False, True)
        ' Naming the set ContractListing sets the root element name of its XML.
        GetUnlottedMarks.DataSetName = "ContractListing"

    End Function
    Public Overridable Function GetLottedMarks(ByVal tintContractListingID As Integer, Optional ByVal pintStatusID As Integer = 0) As DataSet

        Dim objDatabase As New Database("p_obj_production_lotting_get_lotted_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@id", tintContractListingID)
            ' StatusID defaults to 0 and is always added, so leaving it out sends 0 to the
            ' procedure.
            .Add("@StatusID", pintStatusID)
        End With

        ' Return information to Presentation Layer.
        GetLottedMarks = objDatabase.Execute(Database.ResultType.DataSet, False, True)
        GetLottedMarks.DataSetName = "ContractListing"

    End Function
    Public Overridable Function GetReleasedMarks(ByVal tintContractListingID As Integer) As DataSet

        Dim objDatabase As New Database("p_obj_production_lotting_get_released_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@id", tintContractListingID)
        End With

        ' Return information to Presentation Layer.
        GetReleasedMarks = objDatabase.Execute(Database.ResultType.DataSet, False, True)
        GetReleasedMarks.DataSetName = "ContractListing"

    End Function
    Public Overridable Sub LotMarks(ByVal tintContractMarkID As Integer, ByVal tintContractMarkPhaseID As Integer, ByVal tdblQuantityToLot As Double, _
                                    ByVal pintLotID As Integer, Optional ByVal pblnAutoRelease As Boolean = False)
        Dim objDatabase As New Database("p_obj_production_lotting_lot_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@id", tintContractMarkID)
            .Add("@ContractMarkPhaseID", tintContractMarkPhaseID)
            .Add("@QuantityToLot", tdblQuantityToLot)
            .Add("@lotid", pintLotID)
            ' @AutoRelease is added only when true; otherwise the parameter is omitted altogether
            ' rather than sent as 0.
            If pblnAutoRelease Then
                .Add("@AutoRelease", 1)
            End If
            ' The scalar result is discarded.
            .Execute(Database.ResultType.Scalar, False, True)
        End With

    End Sub
    ''' <summary>
    ''' Sends only the transaction ID; the DataSet it executes for is discarded, as in ReleaseMarks
    ''' and UnReleaseMarks.
    ''' </summary>
    Public Sub UnLotMarks(ByVal pstrTransactionID As String)
        Dim objDatabase As New Database("p_obj_production_lotting_unlot_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@TransactionID", pstrTransactionID)
            .Execute(Database.ResultType.DataSet, False, True)
        End With

    End Sub
    Public Sub ReleaseMarks(ByVal pstrTransactionID As String)
        Dim objDatabase As New Database("p_obj_production_lotting_release_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@TransactionID", pstrTransactionID)
            .Execute(Database.ResultType.DataSet, False, True)
        End With

    End Sub
    ''' <summary>
    ''' Unlike ReleaseMarks, this takes a contract listing ID rather than a transaction ID.
    ''' </summary>
    Public Sub ReleaseAllMarks(ByVal tintContractListingID As Integer)
        Dim objDatabase As New Database("p_obj_production_lotting_release_all_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@id", tintContractListingID)
            .Execute(Database.ResultType.DataSet, False, True)
        End With

    End Sub
    Public Sub UnReleaseMarks(ByVal pstrTransactionID As String)
        Dim objDatabase As New Database("p_obj_production_lotting_unrelease_marks", ConnectString, True)

        ' Retrieve Requested Information
        With objDatabase
            .Add("@username", UserName)
            .Add("@TransactionID", pstrTransactionID)
            .Execute(Database.ResultType.DataSet, False, True)
        End With

    End Sub

#End Region
End Class
End Namespace
