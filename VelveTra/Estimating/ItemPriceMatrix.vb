' Reads and saves item price data per section type and facility, copies prices between grades,
' maintains user-defined item extra rates, and exports and imports item extra rates. Each call
' builds a Support.Database command for one procedure with the current user name first. The price
' matrix read relies on the base object's RenameDataTables and on the six table aliases set in the
' constructor. The export and import methods swap in their own procedure names, and import also
' swaps in its own alias, before handing over to the base Export and Import.
Imports System
Imports System.Data
Namespace Estimating

    Public Class ItemPriceMatrix
        Inherits Base.BaseBusinessObject

#Region " Constructor "
        'Constructor
        Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
            MyBase.New(tstrUserName, tstrConnectString)

            'Specify table alias here if applicable
            Me.TableAlias1 = "PriceMatrix"
            Me.TableAlias2 = "AdditionWeight"
            Me.TableAlias3 = "AdditionWeight_Meta"
            Me.TableAlias4 = "AdditionTransport"
            Me.TableAlias5 = "AdditionTransport_Meta"
            Me.TableAlias6 = "UserDefinedColumns"
            ' Only six alias slots are set here, while the sibling classes clear all ten.
            Me.TableAliasSearch = ""

            'Specify stored procedure names here. These can be overidden in the Business Data Logic Layer
            Me.StoredProcInsert = ""
            Me.StoredProcUpdate = "p_obj_itempricematrix_update"
            Me.StoredProcDelete = ""
            Me.StoredProcSearch = ""
            Me.StoredProcGetByID = "p_obj_itempricematrix_getbyid"
            Me.DeleteMetadataOnSave = False
        End Sub
#End Region

        ''' <summary>
        ''' The procedure name is written out here rather than read from StoredProcGetByID, so
        ''' changing that property has no effect on this method.
        ''' </summary>
        Public Function GetItemPriceMatrix(ByVal tintSectionTypeID As Integer, ByVal FacilityID As Integer, Optional ByVal tintGradeID As Integer = 0) As DataSet
            Dim objDB As New Support.Database("p_obj_itempricematrix_getbyid", Me.ConnectString, True)
            Dim objDataSet As DataSet

            objDB.Add("@username", Me.UserName)
            objDB.Add("@id", tintSectionTypeID)
            objDB.Add("@FacilityID", FacilityID)
            ' A grade of 0 is treated as no grade, so @gradeid is omitted rather than sent as 0.
            If tintGradeID <> 0 Then objDB.Add("@gradeid", tintGradeID)

            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)
            objDataSet.DataSetName = Me.TableAlias1 & "Object"
            ' Table names come from the base class's RenameDataTables rather than being set by
            ' hand as in the other readers. The DataSet name is PriceMatrixObject for as long as
            ' TableAlias1 keeps its constructor value.
            Me.RenameDataTables(objDataSet)

            Return objDataSet

        End Function

        ''' <summary>
        ''' This overloads the base Update to add a facility, and does nothing when StoredProcUpdate
        ''' is empty.
        ''' </summary>
        Public Overloads Sub Update(ByVal tobjDataSet As Object, ByVal FacilityID As Integer)
            If Me.StoredProcUpdate = "" Then Exit Sub
            Dim objDB As New Support.Database(Me.StoredProcUpdate, Me.ConnectString, True)

            objDB.Add("@UserName", Me.UserName)
            ' The data argument is typed Object, so GetXml is bound late, at run time. A value
            ' with no GetXml member fails only when this line runs.
            objDB.Add("@XML", tobjDataSet.GetXml)
            objDB.Add("@FacilityID", FacilityID)

            objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True)
        End Sub

        ''' <summary>
        ''' Copies prices for one section type from one grade to another. Each of the eight Boolean
        ''' flags is forwarded unchanged as its own parameter.
        ''' </summary>
        Public Sub CopyGradePrices(ByVal tintSectionTypeID As Integer, ByVal tintFromGradeID As Integer, ByVal tintToGradeID As Integer, ByVal tblnStockist As Boolean, ByVal tblnMill As Boolean, ByVal tblnBOQStockist As Boolean, ByVal tblnBOQMill As Boolean, ByVal pblnMillDiscount As Boolean, ByVal pblnBOQMillDiscount As Boolean, ByVal pblnStockistDiscount As Boolean, ByVal pblnBOQStockistDiscount As Boolean)
            Dim objDB As New Support.Database("p_obj_itempricematrix_copygradeprices", Me.ConnectString, True)
            Dim objDataSet As DataSet

            objDB.Add("@username", Me.UserName)
            objDB.Add("@sectiontypeid", tintSectionTypeID)
            objDB.Add("@fromgradeid", tintFromGradeID)
            objDB.Add("@togradeid", tintToGradeID)
            objDB.Add("@stockist", tblnStockist)
            objDB.Add("@mill", tblnMill)
            objDB.Add("@BOQstockist", tblnBOQStockist)
            objDB.Add("@BOQmill", tblnBOQMill)
            objDB.Add("@MillDiscount", pblnMillDiscount)
            objDB.Add("@BOQMillDiscount", pblnBOQMillDiscount)
            objDB.Add("@StockistDiscount", pblnStockistDiscount)
            objDB.Add("@BOQStockistDiscount", pblnBOQStockistDiscount)

            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True), DataSet)

        End Sub

        Public Function GetUserDefinedItemExtras() As DataSet
            Dim objDB As New Support.Database("p_obj_itempricematrix_get_user_defined_item_extras", Me.ConnectString, True)
            Dim objDataSet As DataSet
            objDB.Add("@username", Me.UserName)

            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.DataSet, False, True), DataSet)

            ' The first table is renamed UserDefinedItemExtra, so at least one result set must
            ' come back.
            objDataSet.Tables(0).TableName = "UserDefinedItemExtra"

            Return objDataSet
        End Function

        Public Sub UpdateUserDefinedItemExtras(ByVal UserDefinedExtraRates As DataSet)
            Dim objDB As New Support.Database("p_obj_itempricematrix_update_user_defined_item_extras", Me.ConnectString, True)
            Dim objDataSet As DataSet
            objDB.Add("@username", Me.UserName)
            ' The whole rates DataSet is sent as XML in a single call.
            objDB.Add("@xml", UserDefinedExtraRates.GetXml)
            objDataSet = CType(objDB.Execute(VelveTra.Support.Database.ResultType.Scalar, False, True), DataSet)
        End Sub

        Public Function ExportItemExtraRates() As String
            ' This replaces StoredProcExport on the instance before calling the base Export, and
            ' the new name stays set after the call returns.
            Me.StoredProcExport = "p_obj_item_extra_rates_export"
            Return MyBase.Export("")
        End Function

        Public Function ImportItemExtraRates(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1, Optional ByVal tarrParameters() As Object = Nothing) As Boolean
            Me.StoredProcImport = "p_obj_item_extra_rates_import"
            ' TableAlias1 stays ItemExtraRates after the import, so a later GetItemPriceMatrix on
            ' the same instance names its DataSet ItemExtraRatesObject. The batch size is 1 when
            ' the caller omits it.
            Me.TableAlias1 = "ItemExtraRates"
            Return MyBase.Import(pXMLFileName, pBatchSize, tarrParameters)
        End Function

    End Class
End Namespace
