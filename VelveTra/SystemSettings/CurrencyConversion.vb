' Configures the inherited operations for currency conversions and adds a rate lookup.
' GetCurrencyRate is Overridable and returns a Double taken from the first cell of the procedure's
' first table.
Imports VelveTra.Base
Imports VelveTra.Support

Namespace SystemSettings
Public Class CurrencyConversion
    Inherits BaseBusinessObject
    
    Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        
        TableAlias1 = "CurrencyConversion"
        TableAlias2 = "CurrencyConversion_Meta"
        TableAliasSearch = "CurrencyConversion"

        StoredProcInsert = "p_obj_currencyconversion_insert"
        StoredProcUpdate = "p_obj_currencyconversion_update"
        StoredProcDelete = "p_obj_currencyconversion_delete"
        StoredProcSearch = "p_obj_currencyconversion_search"
        StoredProcGetByID = "p_obj_currencyconversion_getbyid"
    End Sub

    Public Overridable Function GetCurrencyRate(ByVal FromCurrencyID As Integer, ByVal ToCurrencyID As Integer, ByVal RateDate As Date) As Double
        Dim lobjDatabase As New Database("p_obj_currencyconversion_getcurrencyrate", Me.ConnectString, True)
        lobjDatabase.Add("username", UserName)
        lobjDatabase.Add("FromCurrencyID", FromCurrencyID)
        lobjDatabase.Add("ToCurrencyID", ToCurrencyID)
        lobjDatabase.Add("Date", RateDate)
        Dim tobjDataset As DataSet = lobjDatabase.Execute(Database.ResultType.DataSet, False, True)
        ' When no row matches, the rate falls back to 1.0, so multiplying 250 by it keeps 250.
        ' Otherwise the first cell goes through CDbl; a value of 1.25 would turn 250 into 312.5. A
        ' null first cell would make CDbl throw.
        If tobjDataset.Tables(0).Rows.Count = 0 Then
            Return 1.0 'No rate in database
        Else
            Return CDbl(tobjDataset.Tables(0).Rows(0)(0))
        End If

    End Function
End Class
End Namespace
