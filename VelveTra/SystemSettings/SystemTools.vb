Imports System.Xml

Namespace SystemSettings
''' <summary>
''' The SystemTools encapsulates Business Logic specific to the System
''' </summary>
''' <remarks></remarks>
Public Class SystemTools
    Inherits VelveTra.Base.BaseBusinessObject


    ''' <summary>
    ''' Creates an instance of the System Tools class
    ''' </summary>
    ''' <param name="tstrUserName">Name associated with working with System Tools</param>
    ''' <param name="tstrConnectString">Connection string for the database that stores and retrieves information from</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal tstrUserName As String, ByVal tstrConnectString As String)
        MyBase.New(tstrUserName, tstrConnectString)

        ' These are left empty because each method below names its own stored procedure.
        TableAlias1 = ""
        TableAlias2 = ""

        TableAliasSearch = ""

        StoredProcInsert = ""
        StoredProcUpdate = ""
        StoredProcDelete = ""
        StoredProcSearch = ""
        StoredProcGetByID = ""

    End Sub

    ''' <summary>
    ''' Backup current database
    ''' </summary>
    ''' <param name="tsrBackupFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function BackupDatabase(ByVal tsrBackupFile As String) As String
        Dim ldstReturn As DataSet
        Dim lstrservername As String
        Dim lobjDatabase As Support.Database

        ' MachineName is the computer running this code, which may not be the database server.
        lstrservername = System.Environment.MachineName
        lobjDatabase = New Support.Database("p_obj_systemtools_backup_database", ConnectString, True)
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@FileName", tsrBackupFile)
        lobjDatabase.Add("@ServerName", lstrservername)

        ' The procedure must return at least one row. The first cell of that row is returned as a
        ' String.
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        'return id of backed up record
        Return ldstReturn.Tables(0).Rows(0).Item(0)
    End Function

    ''' <summary>
    ''' This function may be remove but it will be saved in case we need it back in a hurry.
    ''' When this was created it was not wise to open the connection of the software if it was 
    ''' not open for as many times as possible.
    ''' </summary>
    ''' <param name="tintProgID"></param>
    ''' <param name="tstrGUID"></param>
    ''' <returns></returns>
    ''' <remarks>Existing Forms: None</remarks>
    Function ValidateDongleSecurity(ByVal tintProgID As Int16, ByVal tstrGUID As String) As DataSet
        Dim ldstReturn As DataSet

        Dim lobjDatabase As Support.Database
        ' The sp_help result is overwritten below. This call matters only because sp_help raises
        ' an error when xp_dongle is not registered in master.
        lobjDatabase = New Support.Database("master..sp_help", ConnectString, True)
        lobjDatabase.Add("@objname", "xp_dongle")
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)


        lobjDatabase = New Support.Database("master..xp_dongle", ConnectString, True)
        lobjDatabase.Add("@progid", tintProgID)
        lobjDatabase.AddVarchar("@guid", tstrGUID)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        Return ldstReturn

    End Function

    ''' <summary>
    ''' On initialisation of the program, after validaation, it will remove the network dongle and replace it with standard dongle settings
    ''' </summary>
    ''' <param name="tintProgID"></param>
    ''' <param name="tstrGUID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function WriteDongleSecurity(ByVal tintProgID As Int16, ByVal tstrGUID As String) As DataSet
        Dim ldstReturn As DataSet
        Dim lobjDatabase As Support.Database
        ' These are the same calls as in ValidateDongleSecurity; see the note there on sp_help.
        lobjDatabase = New Support.Database("master..sp_help", ConnectString, True)
        lobjDatabase.Add("@objname", "xp_dongle")
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        lobjDatabase = New Support.Database("master..xp_dongle", ConnectString, True)
        lobjDatabase.Add("@progid", tintProgID)
        lobjDatabase.AddVarchar("@guid", tstrGUID)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        Return ldstReturn

    End Function

    ''' <summary>
    ''' Import Strucad grades
    ''' </summary>
    ''' <param name="tstrGradeXMLFile"></param>
    ''' <param name="tintRegionID"></param>
    ''' <remarks></remarks>
    Sub ImportStruCadGrades(ByVal tstrGradeXMLFile As String, ByVal tintRegionID As Integer)
        Dim lsxmlGrades As New XmlDocument
        Dim lobjDatabase As Support.Database

        'open and load strucad grade file
        lsxmlGrades.XmlResolver = Nothing
        ' With the resolver cleared above, Load does not fetch external DTDs or entities that the
        ' file refers to.
        lsxmlGrades.Load(tstrGradeXMLFile)

        'add grade records
        lobjDatabase = New Support.Database("p_obj_systemtools_import_strucad_grades", ConnectString, True)
        lobjDatabase.Add("@UserName", UserName)
        lobjDatabase.Add("@RegionID", tintRegionID)
        ' The whole document is sent as one XML string for the procedure to read, along with the
        ' region.
        lobjDatabase.Add("@XML", lsxmlGrades.InnerXml)
        lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

        'clean up
        lsxmlGrades = Nothing
        lobjDatabase = Nothing


    End Sub

    ''' <summary>
    ''' Get system information
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSystemDetails() As DataSet
        Dim lobjDatabase As Support.Database

        lobjDatabase = New Support.Database("p_obj_system_details", ConnectString, True)
        Return lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

    End Function

    ''' <summary>
    ''' Used to return a list of server databases so that the user will be able to choose the
    ''' working (static) database
    ''' </summary>
    ''' <returns>Datatable containing a listing of all server databases available</returns>
    ''' <remarks></remarks>
    Public Function GetServerDatabases() As DataTable
        'standard using objects to get the database list from the system table
        Dim ldstReturn As DataSet
        Dim ldteReturn As DataTable
        Dim ldviSourceView As DataView
        Dim ldteTableTo As DataTable
        Dim ldrFrom As DataRow
        Dim ldrTo As DataRow

        Dim lobjDatabase As Support.Database
        ' The statement is fixed, so nothing from callers is added to what sp_executesql runs.
        lobjDatabase = New Support.Database("master..sp_executesql", ConnectString, True)
        lobjDatabase.Add("@statement", "SELECT name FROM master.sys.sysdatabases")
        ' The four system databases are filtered out below, and the remaining rows are sorted by
        ' name.
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        'remove system databases
        ldviSourceView = New DataView(ldstReturn.Tables(0), "name not in ('master','tempdb','msdb','model')", "name", DataViewRowState.CurrentRows)
        'set dataset to returned view
        ldteReturn = ldviSourceView.ToTable
        'return value
        '-------------
        'create Datatable
        ldteTableTo = New DataTable
        ' The rows are copied into a new table whose only column is a String named name, whatever
        ' type the server returned.
        ldteTableTo.Columns.Add("name")
        'add details for each row
        For Each ldrFrom In ldteReturn.Rows
            'add new row
            ldrTo = ldteTableTo.NewRow
            'add data
            ldrTo("name") = ldrFrom("name")
            'add to table
            ldteTableTo.Rows.Add(ldrTo)
        Next
        'return populated table
        Return ldteTableTo

    End Function

    ''' <summary>
    ''' Get server installation log
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetServerInstallationLog() As DataSet
        Dim lobjDatabase As Support.Database
        Dim ldstReturn As DataSet

        lobjDatabase = New Support.Database("p_sup_get_installation_log", ConnectString, True)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ' Callers find the table by this name, so the procedure must return at least one result
        ' set.
        ldstReturn.Tables(0).TableName = "InstallationLog"

        Return ldstReturn
    End Function

    ''' <summary>
    ''' Get server installation log for a particular version
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetServerInstallationLog(ByVal pVersion As String) As DataSet
        Dim lobjDatabase As Support.Database
        Dim ldstReturn As DataSet

        lobjDatabase = New Support.Database("p_sup_get_installation_log", ConnectString, True)
        ' This is the same procedure as the other overloads, with only the version filter added.
        lobjDatabase.Add("@Version", pVersion)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ldstReturn.Tables(0).TableName = "InstallationLog"

        Return ldstReturn
    End Function

    ''' <summary>
    ''' Get server installation log for a particular version and hotfix
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetServerInstallationLog(ByVal pVersion As String, pHotfixNumber As Integer) As DataSet
        Dim lobjDatabase As Support.Database
        Dim ldstReturn As DataSet

        lobjDatabase = New Support.Database("p_sup_get_installation_log", ConnectString, True)
        lobjDatabase.Add("@Version", pVersion)
        ' This adds the hotfix filter on top of the version filter.
        lobjDatabase.Add("@HotFixVersion", pHotfixNumber)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ldstReturn.Tables(0).TableName = "InstallationLog"

        Return ldstReturn
    End Function

    ''' <summary>
    ''' Get last installed version
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLastInstalled() As DataSet
        Dim lobjDatabase As Support.Database
        Dim ldstReturn As DataSet

        lobjDatabase = New Support.Database("p_sup_get_last_installed_version", ConnectString, True)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ' At least one result set is required for this rename.
        ldstReturn.Tables(0).TableName = "LastInstalled"
        Return ldstReturn
    End Function

    ''' <summary>
    ''' Get server information
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetServerInformation() As DataSet
        Dim lobjDatabase As Support.Database
        Dim ldstReturn As DataSet

        lobjDatabase = New Support.Database("p_sup_get_server_info", ConnectString, True)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)
        ' Server details are expected first and fixed drive details second. Fewer than two result
        ' sets throws.
        ldstReturn.Tables(0).TableName = "ServerInfo"
        ldstReturn.Tables(1).TableName = "FixedDriveInfo"

        Return ldstReturn

    End Function

    ''' <summary>
    ''' Get licence details
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLicenceDetails(ByVal pKey As String) As String
        Dim lintLoop As Int32
        Dim lobjDatabase As Support.Database
        Dim ldstReturn As DataSet

        Try
            lobjDatabase = New Support.Database("p_obj_Licence_getbyid", ConnectString, True)
            ' This is always queried as Admin with id 0, whatever UserName this object holds.
            lobjDatabase.Add("@UserName", "Admin")
            lobjDatabase.Add("@id", 0)
            ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

            For lintLoop = 0 To ldstReturn.Tables.Count
                ' Each result set holds one licence entry. Its first row's Value is compared with
                ' pKey ignoring case, so key abc matches ABC, and the trimmed Data is returned.
                If UCase(ldstReturn.Tables(lintLoop).Rows(0)("Value")) = pKey.ToUpper Then

                    Return Trim(ldstReturn.Tables(lintLoop).Rows(0)("Data"))

                End If
            Next lintLoop

            Return ""

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Get licence details
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLicenceDetails() As DataSet
        Dim lobjDatabase As Support.Database
        Dim ldstReturn As DataSet

        lobjDatabase = New Support.Database("p_obj_Licence_getbyid", ConnectString, True)
        ' This makes the same call as the keyed overload and returns every result set unfiltered.
        lobjDatabase.Add("@UserName", "Admin")
        lobjDatabase.Add("@id", 0)
        ldstReturn = lobjDatabase.Execute(Support.Database.ResultType.DataSet, False, True)

        Return ldstReturn

    End Function

    ''' <summary>
    ''' Get system object id
    ''' </summary>
    ''' <param name="ObjectName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetBusinessObjectIDFromName(ByVal ObjectName As String, ByVal BusinessObjectName As String) As Integer
        Dim lobjDatabase As Support.Database

        lobjDatabase = New Support.Database("p_obj_systemobject_get_id_from_name", ConnectString, True)
        lobjDatabase.Add("@ObjectName", ObjectName)
        lobjDatabase.Add("@BusinessObjectName", BusinessObjectName)
        Return lobjDatabase.Execute(Support.Database.ResultType.Scalar, False, True)

    End Function
End Class
End Namespace
