' Loads the cutting plans behind a set of nesting items and then reverses cuts on them, using two
' stored procedures. GetCuttingPlans reduces the caller's item table to one identifying column and
' sends it as XML. It returns allocation, item listing and result tables, each allocation and item
' row carrying an Uncut flag that starts False, and an ItemSource relation between them. Uncut
' expects a SourceItems shaped like that output, because it removes the ItemSource relation and
' the other two tables from a clone, and it reads the rows whose Uncut is True. It splits those
' bars into complete cut and part cut sets, taking the part cut set from RequiredItems, and
' submits both sets as XML.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports VelveTra.Support
Imports VelveTra.Base

Namespace ContractManagement

Public Class ContractNestingUnCut
    Inherits VelveTra.Base.BaseBusinessObject

    ''' <summary>
    ''' Every table alias and stored procedure name held by the base class is set empty here, and
    ''' both methods below name their stored procedures directly.
    ''' </summary>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        Me.TableAlias1 = ""
        Me.TableAlias2 = ""
        Me.TableAlias3 = ""
        Me.TableAlias4 = ""
        Me.TableAliasSearch = ""
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = ""
    End Sub

    ''' <summary>
    ''' Only the first table of SourceItems is examined, and it must exist. The returned tables are
    ''' found by position, so the procedure must return at least three result sets in allocation,
    ''' item listing, result order.
    ''' </summary>
    Public Function GetCuttingPlans(ByVal SourceItems As DataSet) As DataSet
        Dim objDataSet As New DataSet
        Dim objDataRow As DataRow
        Dim objDataColumn As DataColumn
        Dim objPrimaryColumn As String = ""

        Dim blnContractMarkPhaseLotItemID As Boolean
        Dim blnSequenceID As Boolean
        Dim blnCuttingPlanID As Boolean
        Dim blnMarkItemID As Boolean
        Dim blnItemReservationID As Boolean
        ' Columns are removed from this copy only, so the caller's DataSet keeps every column it
        ' passed in.
        Dim objSourceItems As DataSet = SourceItems.Copy

        ' Each flag records whether the candidate column exists, so the later Item lookups by name
        ' run only on columns that are present; looking up a missing column by name would throw.
        blnContractMarkPhaseLotItemID = SourceItems.Tables.Item(0).Columns.Contains("ContractMarkPhaseLotItemID")
        blnSequenceID = SourceItems.Tables.Item(0).Columns.Contains("SequenceID")
        blnCuttingPlanID = SourceItems.Tables.Item(0).Columns.Contains("CuttingPlanID")
        blnMarkItemID = SourceItems.Tables.Item(0).Columns.Contains("MarkItemID")
        blnItemReservationID = SourceItems.Tables.Item(0).Columns.Contains("ItemReservationID")

        'Determine get type
        If SourceItems.Tables.Item(0).Rows.Count > 0 Then
            ' The five checks run in priority order ContractMarkPhaseLotItemID, SequenceID,
            ' CuttingPlanID, MarkItemID, ItemReservationID, and the first column that exists and
            ' is non-null in row 0 wins. For example, if row 0 has SequenceID DBNull and
            ' MarkItemID 7, MarkItemID is chosen. Later rows are never consulted.
            If blnContractMarkPhaseLotItemID = True Then
                If objPrimaryColumn = "" Then
                    If Not IsDBNull(SourceItems.Tables.Item(0).Rows(0).Item("ContractMarkPhaseLotItemID")) Then
                        objPrimaryColumn = "ContractMarkPhaseLotItemID"
                    End If
                End If
            End If
            If blnSequenceID = True Then
                If objPrimaryColumn = "" Then
                    If Not IsDBNull(SourceItems.Tables.Item(0).Rows(0).Item("SequenceID")) Then
                        objPrimaryColumn = "SequenceID"
                    End If
                End If
            End If
            If blnCuttingPlanID = True Then
                If objPrimaryColumn = "" Then
                    If Not IsDBNull(SourceItems.Tables.Item(0).Rows(0).Item("CuttingPlanID")) Then
                        objPrimaryColumn = "CuttingPlanID"
                    End If
                End If
            End If
            If blnMarkItemID = True Then
                If objPrimaryColumn = "" Then
                    If Not IsDBNull(SourceItems.Tables.Item(0).Rows(0).Item("MarkItemID")) Then
                        objPrimaryColumn = "MarkItemID"
                    End If
                End If
            End If
            If blnItemReservationID = True Then
                If objPrimaryColumn = "" Then
                    If Not IsDBNull(SourceItems.Tables.Item(0).Rows(0).Item("ItemReservationID")) Then
                        objPrimaryColumn = "ItemReservationID"
                    End If
                End If
            End If

            ' If no candidate qualified, or the table has no rows, the copy keeps all of its
            ' columns and is sent unchanged.
            If objPrimaryColumn <> "" Then
                ' The loop enumerates the original table's columns while removing from the copy;
                ' removing from the collection being enumerated would break the loop.
                For Each objDataColumn In SourceItems.Tables(0).Columns
                    If objDataColumn.ColumnName <> objPrimaryColumn Then
                        objSourceItems.Tables.Item(0).Columns.Remove(objDataColumn.ColumnName)
                    End If
                Next
            End If
        End If

        ' GetXml names each row element after its table, so renaming the table makes the procedure
        ' always receive Table elements, whatever the caller named it.
        objSourceItems.Tables.Item(0).TableName = "Table"

        Dim om As Database = New Database("p_obj_contractnesting_uncutting_getcuttingplans", Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@XML", objSourceItems.GetXml)
        objDataSet = om.Execute(Database.ResultType.DataSet, False, True)

        'Rename tables
        objDataSet.Tables(0).TableName = "NestingResultAllocation"
        objDataSet.Tables(1).TableName = "NestingResultItemListing"
        objDataSet.Tables(2).TableName = "NestingResult"
        ' The Uncut flag exists only in this client-side DataSet. The procedure does not return
        ' it, and Uncut later filters on it.
        objDataSet.Tables.Item("NestingResultAllocation").Columns.Add("Uncut", Type.GetType("System.Boolean"))
        objDataSet.Tables.Item("NestingResultItemListing").Columns.Add("Uncut", Type.GetType("System.Boolean"))

        'Set columns
        For Each objDataRow In objDataSet.Tables.Item("NestingResultAllocation").Rows
            ' Every row starts as not uncut, so only rows the caller later sets True are picked up
            ' by the Uncut=True filter.
            objDataRow.Item("Uncut") = False
        Next
        For Each objDataRow In objDataSet.Tables.Item("NestingResultItemListing").Rows
            objDataRow.Item("Uncut") = False
        Next

        'Setup a relationship
        objDataSet.Relations.Add("ItemSource", objDataSet.Tables("NestingResultAllocation").Columns.Item("NestingResultAllocationID"), objDataSet.Tables("NestingResultItemListing").Columns.Item("NestingResultAllocationID"), False)

        ' The ItemSource relation added above is created with its last argument False, so no
        ' unique or foreign key constraints are added; item rows without a matching allocation are
        ' still accepted.
        Return objDataSet
    End Function

    ''' <summary>
    ''' RequiredItems is reshaped in place, so the caller's DataSet is altered. Columns.Remove
    ''' throws if a column is absent, so RequiredItems must contain every column named below, and it
    ''' cannot go through this method a second time.
    ''' </summary>
    Public Sub Uncut(ByVal SourceItems As DataSet, ByVal RequiredItems As DataSet, ByVal RecoveryOption As Byte, ByVal ReturnOption As Byte, ByVal UnIssueMarkItems As Boolean)
        Dim objDataRow As DataRow
        Dim objDataColumn As DataColumn
        Dim objCompleteCutBars As DataSet

        'Modify RequiredItems to be partcut allocation
        RequiredItems.Tables("StockListing").Columns.Item("AvailableLengthsID").ColumnName = "NestingResultAllocationID"
        ' The rename just before this maps AvailableLengthsID to NestingResultAllocationID. That
        ' rename must come before the Select below, which filters StockListing by that column
        ' name.
        RequiredItems.Tables("StockListing").Columns.Remove("Accept")
        RequiredItems.Tables("StockListing").Columns.Remove("StockID")
        RequiredItems.Tables("StockListing").Columns.Remove("Cost")
        RequiredItems.Tables("StockListing").Columns.Remove("Items")
        RequiredItems.Tables("StockListing").Columns.Remove("ItemID")
        RequiredItems.Tables("StockListing").Columns.Remove("Length")
        RequiredItems.Tables("StockListing").Columns.Remove("Quantity")
        RequiredItems.Tables("StockListing").Columns.Remove("EstimateCuttingTime")
        RequiredItems.Tables("StockListing").Columns.Remove("NRAAux1")
        RequiredItems.Tables("StockListing").Columns.Remove("NRAAux2")
        RequiredItems.Tables("StockListing").Columns.Remove("NRAAux3")
        ' ItemListing is given the same ID names as the NestingResultItemListing table, keyed to
        ' the same allocation IDs as StockListing.
        RequiredItems.Tables("ItemListing").Columns.Item("AvailableLengthsID").ColumnName = "NestingResultAllocationID"
        RequiredItems.Tables("ItemListing").Columns.Item("ItemListingID").ColumnName = "NestingResultItemListingID"
        RequiredItems.Tables("ItemListing").Columns.Remove("StockID")
        RequiredItems.Tables("ItemListing").Columns.Remove("Length")
        RequiredItems.Tables("ItemListing").Columns.Remove("ItemID")
        RequiredItems.Tables("ItemListing").Columns.Remove("EstimateCuttingTime")
        RequiredItems.Tables("ItemListing").Columns.Remove("NRIAux1")
        RequiredItems.Tables("ItemListing").Columns.Remove("NRIAux2")
        RequiredItems.Tables("ItemListing").Columns.Remove("NRIAux3")

        'Setup complete cut bars
        objCompleteCutBars = SourceItems.Clone
        ' The relation is dropped first because a table that takes part in a relationship cannot
        ' be removed from the DataSet.
        objCompleteCutBars.Relations.Remove("ItemSource")
        objCompleteCutBars.Tables.Remove("NestingResultItemListing")
        objCompleteCutBars.Tables.Remove("NestingResult")
        ' Bars flagged Uncut but absent from StockListing count as completely cut. For example, if
        ' allocations 10 and 11 are flagged and StockListing holds ID 11, only 10 is imported
        ' here, and 11 travels as a part cut bar.
        For Each objDataRow In SourceItems.Tables.Item("NestingResultAllocation").Select("Uncut=True")
            If RequiredItems.Tables.Item("StockListing").Select("NestingResultAllocationID=" & objDataRow.Item("NestingResultAllocationID").ToString).Count = 0 Then
                objCompleteCutBars.Tables.Item("NestingResultAllocation").ImportRow(objDataRow)
            End If
        Next
        ' The columns are trimmed after the import so that ImportRow sees the full schema. Only
        ' the ID and Quantity reach the XML.
        For Each objDataColumn In SourceItems.Tables.Item("NestingResultAllocation").Columns
            If objDataColumn.ColumnName <> "NestingResultAllocationID" And objDataColumn.ColumnName <> "Quantity" Then
                objCompleteCutBars.Tables.Item("NestingResultAllocation").Columns.Remove(objDataColumn.ColumnName)
            End If
        Next

        Dim om As Database = New Database("p_obj_contractnesting_uncutting_uncut", Me.ConnectString, True)
        om.Add("@UserName", Me.UserName)
        om.Add("@RecoveryOption", RecoveryOption)
        ' ReturnOption is sent as the @RecoverCompleteBar parameter, and RecoveryOption under its
        ' own name.
        om.Add("@RecoverCompleteBar", ReturnOption)
        om.Add("@UnIssueMarkItems", UnIssueMarkItems)
        om.Add("@CompleteCutBars", objCompleteCutBars.GetXml)
        om.Add("@PartCutBars", RequiredItems.GetXml)
        ' The scalar result is discarded. Failures surface only as exceptions from Execute.
        om.Execute(Database.ResultType.Scalar, False, True)
    End Sub

End Class

End Namespace
