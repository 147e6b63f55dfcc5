' Exposes system information through GetInfo, which calls one stored procedure with no parameters;
' the constructor sets only the SystemInfo alias and leaves every procedure name empty.
Imports VelveTra.Base

Namespace SystemSettings
Public Class SystemAbout
    Inherits BaseBusinessObject

    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)
        Me.TableAlias1 = "SystemInfo"
        Me.TableAlias2 = ""
        Me.TableAliasSearch = ""
        Me.StoredProcInsert = ""
        Me.StoredProcUpdate = ""
        Me.StoredProcDelete = ""
        Me.StoredProcSearch = ""
        Me.StoredProcGetByID = ""
    End Sub

    Public Function GetInfo() As DataSet
        ' No user name parameter is added, and the DataSet is returned exactly as the procedure
        ' produces it, with no renaming.
        Dim objDB As New Support.Database("p_obj_system_About", MyBase.ConnectString, True)
        Return objDB.Execute(Support.Database.ResultType.DataSet, False, True)
    End Function

End Class
End Namespace
