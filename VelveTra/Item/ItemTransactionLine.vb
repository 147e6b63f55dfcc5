Option Strict Off
Option Explicit On
Imports VelveTra.Support
Imports VelveTra.Base

Namespace Item
  ''' <summary>
  ''' Transaction lines using only the first two table aliases; aliases three to ten are blank. The
  ''' search alias and search procedure are both blank, so only insert, update, delete and get-by-ID
  ''' are named.
  ''' </summary>
  Public Class ItemTransactionLine
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
      MyBase.New(tstrUserName, tstrConnectString)
      'Set the Table Aliases for the object
      TableAlias1 = "TransactionLine"
      TableAlias2 = "TransactionLine_Meta"
      TableAlias3 = ""
      TableAlias4 = ""
      TableAlias5 = ""
      TableAlias6 = ""
      TableAlias7 = ""
      TableAlias8 = ""
      TableAlias9 = ""
      TableAlias10 = ""

      'Set the alias of the table data will be returned from
      'when doing a generic search on the object.
      TableAliasSearch = ""

      'Set the names of the different stored procedures
      'REQUIRED FOR ALL OBJECTS!!!
      StoredProcInsert = "p_obj_TransactionLine_insert"
      StoredProcUpdate = "p_obj_TransactionLine_update"
      StoredProcDelete = "p_obj_TransactionLine_delete"
      StoredProcSearch = ""
      StoredProcGetByID = "p_obj_TransactionLine_getbyid"
    End Sub
  End Class
End Namespace
