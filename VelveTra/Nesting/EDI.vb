' Wraps the stored procedures behind EDI file exchange with suppliers and fabricators. These cover
' choosing suppliers, creating prelim or detailed files, listing sent and received files, reading
' file contents, resending or cancelling, and turning received files into nests, sales orders and
' purchase orders. Every method builds a Database command for one procedure, adds @UserName first
' and then its own parameters, and executes it on the inherited ConnectString. DataSets coming in
' are passed as XML text through GetXml, so their DataSetName and table names shape the elements
' the procedure receives. Several results have their tables renamed before return, so callers can
' address them by fixed names such as EMail and Table. Nothing is kept between calls beyond the
' user name and connection string given to the constructor.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace Nesting
Public Class EDI
    Inherits BaseBusinessObject
#Region " Methods "
    ''' <summary>
    ''' Only the delete-by-ID procedure is named here; the table aliases and the other procedure
    ''' names are left empty, so those inherited operations have no procedure configured by this
    ''' class.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)

        MyBase.New(tstrUserName, tstrConnectString)

        TableAlias1 = ""
        TableAlias1 = ""
        TableAlias2 = ""

        TableAliasSearch = ""

        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDeleteByID = "p_obj_production_edifile_deletebyid"
        StoredProcSearch = ""
        StoredProcGetByID = ""
    End Sub
    ''' <summary>
    ''' Returns supplier rows for a contract. intMode and the XML of SourceItems are handed to the
    ''' procedure unchanged, so their meaning is decided there.
    ''' </summary>
    Public Function GetSuppliers(ByVal intContractID As Integer, ByVal intMode As Integer, _
                                ByVal SourceItems As DataSet) As DataSet
        'result set contains:
        'Supplier.SupplierID
        'Supplier.CompanyName
        'Supplier.Phone
        'Supplier.Fax
        'ARC_EDIFAction.Action
        'ARC_Contract.ContractNo

        Dim objDatabase As New Database("p_obj_Production_EDI_Suppliers_Select", _
                                        ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@ContractID", intContractID)
            .Add("@Mode", intMode)
            ' GetXml serialises the whole DataSet without its schema; SourceItems must not be
            ' Nothing, or this line throws before the procedure is called.
            .Add("@SourceItems", SourceItems.GetXml())
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        Return dsResults

    End Function
    ''' <summary>
    ''' Returns the same columns as GetSuppliers, but the procedure is filtered by batch number and
    ''' nesting result instead of by mode and source items.
    ''' </summary>
    Public Function GetSuppliersNotSentTo(ByVal strEDIBatchNo As String, ByVal intContractID As Integer, ByVal intNestingResultID As Integer) As DataSet
        'result set contains:
        'Supplier.SupplierID
        'Supplier.CompanyName
        'Supplier.Phone
        'Supplier.Fax
        'ARC_EDIFAction.Action
        'ARC_Contract.ContractNo

        Dim objDatabase As New Database("p_obj_Production_EDI_Suppliers_Select_Not_Sent_To", _
                                        ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIBatchNo", strEDIBatchNo)
            .Add("@ContractID", intContractID)
            .Add("@NestingResultID", intNestingResultID)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        Return dsResults

    End Function
    Public Function GetSentEDIFiles(ByVal pintLicenceMode As Byte, ByVal pintContractListingID As Integer) As DataSet
        'result set contains:
        'ProductionEDIFile.DateCreated
        'ContractListing.ContractID
        'ProductionEDIFileType.CodeValue
        'Supplier.CompanyName
        'User.FullName
        'ProductionEDIFile.DateApproved
        'ProductionEDIFile.DateSent
        'ProductionEDIFile.EDIBatchNo
        'ProductionEDIFile.ProductionEDIFileID
        Dim objDatabase As New Database("p_obj_production_edifiles_sent", ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@LicenceMode", pintLicenceMode)
            .Add("@ContractListingID", pintContractListingID)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        Return dsResults

    End Function
    ''' <summary>
    ''' pintCadInterfaceTypeID defaults to 0 and is always added, so leaving it out sends 0 rather
    ''' than omitting the parameter.
    ''' </summary>
    Public Function GetReceivedEDIFiles(ByVal pintLicenceMode As Byte, Optional ByVal pintCadInterfaceTypeID As Byte = 0) As DataSet
        'result set contains:
        'ProductionEDIFile.DateSent
        'EDICode for pintCadInterfaceTypeID
        'ProductionEDIFile.EDIFilename
        'Supplier.Code
        Dim objDatabase As New Database("p_obj_production_edifiles_received", ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@LicenceMode", pintLicenceMode)
            .Add("@CadInterfaceTypeID", pintCadInterfaceTypeID)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        Return dsResults

    End Function

    ''' <summary>
    ''' Creates a fabricator EDI file from the marked items in strXML and returns two tables,
    ''' renamed EMail and Table. The file type picks the procedure: for example, 2 runs
    ''' createprelim, while 1, 3 or any other value runs createdetailed.
    ''' </summary>
    Public Function EDIFileFabricatorInsert(ByVal intContractId As Integer, ByVal intEDIFileType As Integer, _
                                    ByVal strXML As String, ByVal intSupplierId As Integer, ByVal intNestingResultId As Integer, ByVal intPurchaseOrderID As Integer, ByVal intBatchNo As Integer, ByVal intWorkstationID As Integer, ByVal blnCutToLength As Boolean) As DataSet
        'Create the EDIFile detailed or prelim from the selected items
        Dim objDatabase As Database = Nothing
        Dim dsResults As DataSet ' nesting result

        dsResults = Nothing

        If intEDIFileType = 2 Then ' Steel Prelim
            objDatabase = New Database("p_obj_production_edifile_fabricator_createprelim", ConnectString, True)
        Else ' Detailed
            objDatabase = New Database("p_obj_production_edifile_fabricator_createdetailed", ConnectString, True)
        End If

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@ContractID", intContractId)
            .Add("@XMLMarkItems", strXML)
            .Add("@SupplierId", intSupplierId)
            .Add("@NestingResultId", intNestingResultId)
            .Add("@PurchaseOrderID", intPurchaseOrderID)
            .Add("@BatchNo", intBatchNo)
            .Add("@WorkstationID", intWorkstationID)
            ' Only the detailed procedure is given @CutToLength; with type 2, blnCutToLength is
            ' ignored.
            If intEDIFileType <> 2 Then ' Detailed
                .Add("@CutToLength", blnCutToLength)
            End If
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        ' The procedure must return at least two result sets. With fewer, this indexing throws
        ' after the database work has already run.
        dsResults.Tables(0).TableName = "EMail"
        dsResults.Tables(1).TableName = "Table"

        objDatabase = Nothing

        Return dsResults
    End Function
    ''' <summary>
    ''' Supplier-side counterpart of EDIFileFabricatorInsert, taking only the contract. Here type 4
    ''' selects the prelim procedure and every other value the detailed one.
    ''' </summary>
    Public Function EDIFileSupplierInsert(ByVal intContractID As Integer, ByVal intEDIFileType As Integer) As DataSet
        'Create the EDIFile detailed or prelim from the selected items
        Dim objDatabase As Database = Nothing
        Dim dsResults As DataSet ' nesting result

        dsResults = Nothing

        If intEDIFileType = 4 Then ' Bar Prelim
            objDatabase = New Database("p_obj_production_edifile_supplier_createprelim", ConnectString, True)
        Else ' Detailed
            objDatabase = New Database("p_obj_production_edifile_supplier_createdetailed", ConnectString, True)
        End If

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@ContractID", intContractID)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        dsResults.Tables(0).TableName = "EMail"
        dsResults.Tables(1).TableName = "Table"

        objDatabase = Nothing

        Return dsResults
    End Function

    ''' <summary>
    ''' Passes the received file's ID, its XML content and an e-mail string to one procedure, and
    ''' returns the scalar it produces as the Integer result.
    ''' </summary>
    Public Function EDIFileReceived(ByVal strID As String, ByVal strXML As String, ByVal strEMail As String) As Integer
        'Creates the Nesting & patterns from the EDI file - this may involve creating multiple nests if the suplier has patterns at multiple sites

        Dim objDatabase As New Database("p_obj_Production_EDIFile_Received", ConnectString, True)

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@ID", strID)
            .Add("@XML", strXML)
            .Add("@EMail", strEMail)
        End With

        Return objDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Function
    ''' <summary>
    ''' Reads the records of one stored EDI file. The file type and the sent/received flag are Bytes
    ''' passed straight through to the procedure.
    ''' </summary>
    Public Function GetEDIFileData(ByVal intEDIFileID As Integer, ByVal pintEDIFileTypeID As Byte, ByVal pintEDISentReceived As Byte) As DataSet
        'result set contains
        'ProductionEDIFile
        'ProductionEDIFile_Meta
        'ProductionEDIFileData.RecordNo
        'ProductionEDIFile.EDIFilename
        'ProductionEDIFileSuplier.Site
        Dim objDatabase As New Database("p_obj_production_edifile_getfromtable", ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIFileID", intEDIFileID)
            .Add("@FileType", pintEDIFileTypeID)
            .Add("@SentReceived", pintEDISentReceived)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        ' Naming the set CADFile and the first table Item makes GetXml produce a CADFile root with
        ' one Item element per row; for example, three records give three Item elements.
        dsResults.DataSetName = "CADFile"
        dsResults.Tables(0).TableName = "Item"

        Return dsResults

    End Function

    ''' <summary>
    ''' Repeats a send for one supplier, contract and nesting result, returning the same EMail and
    ''' Table pair as the create methods.
    ''' </summary>
    Public Function EDIFileSendAgain(ByVal intSupplierID As Integer, ByVal intContractID As Integer, ByVal intNestingResultID As Integer) As DataSet

        Dim objDatabase As New Database("p_obj_Production_EDIFile_Send_Again", ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@SupplierID", intSupplierID)
            .Add("@ContractID", intContractID)
            .Add("@NestingResultID", intNestingResultID)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        dsResults.Tables(0).TableName = "EMail"
        dsResults.Tables(1).TableName = "Table"

        Return dsResults

    End Function
    ''' <summary>
    ''' Unlike the create, send-again and resend methods, the result tables are returned without
    ''' renaming.
    ''' </summary>
    Public Function EDIFileCancel(ByVal intEDIFileId As Integer) As DataSet

        Dim objDatabase As New Database("p_obj_Production_EDIFile_Cancel", ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIFileId", intEDIFileId)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        Return dsResults

    End Function

    ''' <summary>
    ''' The file type goes to the procedure as a String here, not as the numeric type IDs the create
    ''' methods branch on.
    ''' </summary>
    Public Function EDIFileResend(ByVal intEDIFileId As Integer, ByVal strEDIFileType As String, _
                                  ByVal pintLicenceMode As Byte) As DataSet

        Dim objDatabase As New Database("p_obj_production_edifile_resend", ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIFileId", intEDIFileId)
            .Add("@FileType", strEDIFileType)
            .Add("@LicenceMode", pintLicenceMode)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        dsResults.Tables(0).TableName = "EMail"
        dsResults.Tables(1).TableName = "Table"

        Return dsResults

    End Function

    ''' <summary>
    ''' Returns the bars and marks of one EDI file as a nested ParentBar/Marks structure. CAD
    ''' interface type 4 reads the prelim items; any other value reads the detailed items.
    ''' </summary>
    Public Function EDIFileSelectItems(ByVal intEDIFileID As Integer, ByVal intCADInterfaceType As Integer) As DataSet
        Dim objDatabase As Database
        Dim dsResults As DataSet
        ' VB array bounds are upper indexes, so (1) gives each array two slots, one per key
        ' column.
        Dim dtBarColumn(1), dtMarksColumn(1) As DataColumn
        Dim dtRelation As DataRelation

        If intCADInterfaceType = 4 Then
            objDatabase = New Database("p_obj_production_edifiles_fabricator_select_prelim_items", ConnectString, True)
        Else
            objDatabase = New Database("p_obj_production_edifiles_fabricator_select_detailed_items", ConnectString, True)
        End If

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIFileId", intEDIFileID)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        dsResults.Tables(0).TableName = "ParentBar"
        dsResults.Tables(1).TableName = "Marks"

        ' Bars and marks are linked on the pair BarNo and StatusID, so a mark joins a bar only
        ' when both match. For example, BarNo 7 with StatusID 2 does not join BarNo 7 with
        ' StatusID 3.
        dtBarColumn(0) = dsResults.Tables("ParentBar").Columns("BarNo")
        dtBarColumn(1) = dsResults.Tables("ParentBar").Columns("StatusID")

        dtMarksColumn(0) = dsResults.Tables("Marks").Columns("BarNo")
        dtMarksColumn(1) = dsResults.Tables("Marks").Columns("StatusID")

        dtRelation = New DataRelation("Marks", dtBarColumn, dtMarksColumn)
        ' This DataRelation constructor also creates constraints. Adding the relation therefore
        ' needs unique BarNo/StatusID pairs in ParentBar and a parent row for each non-null Marks
        ' pair, otherwise Add throws.
        dsResults.Relations.Add(dtRelation)
        ' Nested makes GetXml and WriteXml place each Marks row inside its ParentBar element
        ' instead of listing the two tables side by side.
        dtRelation.Nested = True

        Return dsResults

    End Function

    ''' <summary>
    ''' Sends the chosen items as XML together with the file, supplier, interface type and
    ''' auto-release flag; the first result table is renamed PurchaseOrders.
    ''' </summary>
    Public Function EDIFileNestingInsert(ByVal intEDIFileID As Integer, ByVal intSupplierID As Integer, ByVal dsItems As DataSet, ByVal pintCadInterfaceTypeID As Byte, ByVal AutoReleasePO As Boolean) As DataSet
        'Creates the Nesting & patterns from the EDI file - this may involve creating multiple nests if the suplier has patterns at multiple sites

        Dim objDatabase As New Database("p_obj_production_edifiles_nesting_insert", ConnectString, True)
        Dim dsResults As DataSet

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIFileId", intEDIFileID)
            .Add("@SupplierID", intSupplierID)
            .Add("@XML", dsItems.GetXml())
            .Add("@CadInterfaceTypeID", pintCadInterfaceTypeID)
            .Add("@AutoReleasePO", AutoReleasePO)
            dsResults = .Execute(Database.ResultType.DataSet, False, True)
        End With

        dsResults.Tables(0).TableName = "PurchaseOrders"

        Return dsResults

    End Function
    ''' <summary>
    ''' The dsResults argument is input here: it is serialised with GetXml, and the scalar the
    ''' procedure returns is the result.
    ''' </summary>
    Public Function EDIFileSalesOrderInsert(ByVal intContractID As Integer, ByVal dsResults As DataSet) As Integer
        'Create Sales Order From the EDI Interface Nesting Results
        Dim objDatabase As New Database("p_obj_contractnesting_salesorder_insert", ConnectString, True)
        Dim MyReturn As Integer

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@ContractID", intContractID)
            .Add("@XML", dsResults.GetXml())
            MyReturn = .Execute(Database.ResultType.Scalar, False, True)
        End With

        Return MyReturn

    End Function

    ''' <summary>
    ''' Returns the procedure's DataSet without renaming any table.
    ''' </summary>
    Public Function ReceivedEDIFileCount(ByVal pintLicenceMode As Byte) As DataSet
        'Get a Count of received EDI Files Notifications
        Dim objDatabase As New Database("p_obj_production_edifiles_received_count", ConnectString, True)

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@LicenceMode", pintLicenceMode)
        End With

        Return objDatabase.Execute(Database.ResultType.DataSet, False, True)

    End Function
    Public Function PurchaseOrderInsert(ByVal intContractID As Integer, ByVal intPrelimDetail As Byte) As Integer
        Dim objDatabase As New Database("p_obj_production_edifiles_purchaseorder_insert", ConnectString, True)

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@ContractID", intContractID)
            .Add("@PrelimDetail", intPrelimDetail)
        End With

        Return objDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Function
    Public Sub UpdateEDIFileToSent(ByVal pEDIFileID As Integer, ByVal pLicenceMode As Integer)
        'Update EDI Files to sent so that it does not get sent again

        Dim objDatabase As New Database("p_obj_production_edifiles_updatetosent", ConnectString, True)

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIFileID", pEDIFileID)
            .Add("@LicenceMode", pLicenceMode)
        End With

        ' Executed for its effect in the database only; the scalar is discarded and the Sub
        ' returns nothing.
        objDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Sub
    ''' <summary>
    ''' Like UpdateEDIFileToSent, this returns nothing, so no outcome of the check reaches the
    ''' caller through this method.
    ''' </summary>
    Public Sub EDIFileCheckIfSent(ByVal pEDIFileID As Integer)
        'Check if the EDI File has been sent as it may be waiting for licence mode

        Dim objDatabase As New Database("p_obj_production_edifiles_checkifsent", ConnectString, True)

        With objDatabase
            .Add("@UserName", UserName)
            .Add("@EDIFileID", pEDIFileID)
        End With

        objDatabase.Execute(Database.ResultType.Scalar, False, True)

    End Sub
#End Region
End Class
End Namespace
