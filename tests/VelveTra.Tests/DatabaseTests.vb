Imports VelveTra.Support

Public Class DatabaseTests

    <Fact>
    Public Sub Execute_WithNoArguments_GivesTheProceduresDataSet()
        Dim lobjRows As New DataSet
        lobjRows.Tables.Add("Table").Columns.Add("Value", GetType(Integer))
        lobjRows.Tables(0).Rows.Add(42)
        Using lobjService As New SoapResponder(lobjRows)
            Dim lobjDatabase As New Database("p_obj_contractbudget_get", lobjService.Url)
            lobjDatabase.Add("@ID", 3)
            ' Execute with no argument gives back the DataSet that SoapResponder serialised into
            ' its reply, here one table holding the single row 42.
            Dim lobjResult As DataSet = lobjDatabase.Execute()
            Assert.Equal(42, lobjResult.Tables(0).Rows(0)("Value"))
            ' The recorded request is HTML-decoded before matching, since its attributes arrive
            ' escaped; the Integer 3 goes out with Type="Integer".
            Assert.Contains("<Procedure Name=""p_obj_contractbudget_get"" /><Parameter Name=""@ID"" Type=""Integer"" Value=""3"" />",
                System.Net.WebUtility.HtmlDecode(lobjService.Requests.Last()))
        End Using
    End Sub

End Class
