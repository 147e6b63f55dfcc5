Namespace SystemSettings
''' <summary>
''' Business object for languages and their string translations. Besides the standard operations, it
''' reads the right-to-left setting and exports a language's translations to an XML file.
''' </summary>
Public Class Language
    Inherits Base.BaseBusinessObject
    Private lobjTranslationTable As New DataTable
    Public Sub New(ByVal tstrUserName As String, tstrConnectString As String)
        MyBase.new(tstrUserName, tstrConnectString)
        TableAlias1 = "Language"
        TableAlias2 = "LanguageStringTranslation"
        TableAlias3 = "Language_Meta"
        TableAliasSearch = "Language"
        StoredProcInsert = "p_obj_Language_insert"
        StoredProcUpdate = "p_obj_Language_update"
        StoredProcDelete = "p_obj_Language_delete"
        StoredProcSearch = "p_obj_Language_search"
        StoredProcGetByID = "p_obj_Language_getbyid"
        StoredProcImport = "p_obj_Language_import"
    End Sub
    ''' <summary>
    ''' Returns the settings procedure's single scalar for the language code as an Integer.
    ''' </summary>
    Public Function GetRTLLanguageSetting(ByVal tcLanguageCode As String) As Integer
        Dim db As New Support.Database("p_obj_language_get_language_settings", Me.ConnectString, True)
        db.Add("@LanguageCode", tcLanguageCode)
        Return db.Execute(Support.Database.ResultType.Scalar, False, True)
    End Function

    ''' <summary>
    ''' Looks a language up by its code instead of a numeric ID. Returns Nothing when no GetByID
    ''' procedure is set.
    ''' </summary>
    Public Overloads Function GetByID(ByVal tstrLanguageCode As String) As DataSet
        If StoredProcGetByID = "" Then
            Return Nothing
        Else
            Dim db As New Support.Database(Me.StoredProcGetByID, Me.ConnectString, True)
            db.Add("@username", Me.UserName)
            db.Add("@code", tstrLanguageCode)
            Dim dsReturn As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
            dsReturn.DataSetName = Me.TableAlias1 & "Object"
            RenameDataTables(dsReturn)
            Return dsReturn
        End If
    End Function

    Public Overrides Function Import(ByVal pXMLFileName As String, Optional ByVal pBatchSize As Integer = 1, Optional ByVal tarrParameters() As Object = Nothing) As Boolean
        Dim lobjXMLDoc As New System.Xml.XmlDocument
        ' Set before Load so that external references in the file are not resolved.
        lobjXMLDoc.XmlResolver = Nothing
        lobjXMLDoc.Load(pXMLFileName)
        Dim db As New Support.Database("p_obj_language_import", Me.ConnectString, True)
        db.Add("@UserName", Me.UserName)
        ' Unlike the item cross-reference import, the whole document goes to the procedure in one
        ' call.
        db.Add("@XML", lobjXMLDoc.InnerXml)
        db.Execute(Support.Database.ResultType.Scalar, False, True)
        lobjXMLDoc = Nothing
        db = Nothing
        Return True

    End Function

    'Update language files - export the translations of the given language.
    'This is specifically designed to facilitate the updating of language files between
    'systems (e.g., QA to Production) where language files have been maintained in one
    'system and then need to be made available to the other system.
    Public Sub ExportLanguageFile(ByVal pintLanguageID As Integer,
                                         ByVal pstrExportFile As String,
                                         ByVal pblnExportTranslatedStringsOnly As Boolean)

        ' get the translations by language defined - A Language dataset will be returned 
        ' with the Language header and accompanied by the list of translations for 
        ' that language

        Dim db As New Support.Database("p_obj_language_export", Me.ConnectString, True)
        db.Add("@username", Me.UserName)
        db.Add("@LanguageID", pintLanguageID)
        db.Add("@TranslationsOnly", pblnExportTranslatedStringsOnly)
        Dim dsReturnData As DataSet = db.Execute(Support.Database.ResultType.DataSet, False, True)
        ' The procedure must return the language header first and the translations second. These
        ' names then become the root and row elements in the written XML.
        dsReturnData.DataSetName = "LanguageObject"
        dsReturnData.Tables(0).TableName = "Language"
        dsReturnData.Tables(1).TableName = "LanguageStringTranslation"
        ' WriteXml to a path replaces any existing file at that location.
        dsReturnData.WriteXml(pstrExportFile)

    End Sub

End Class
End Namespace
