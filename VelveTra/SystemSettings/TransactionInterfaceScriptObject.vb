' Wraps a TransactionInterface business object so a caller can move transactions out of and into
' the database in one session. It carries the interface type, reference values, file settings and
' an optional progress display between calls. For export, a caller reads rows with
' GetTransactionsToExport, then marks each row with SetTransactionToExported and records the
' outcome with WriteToTransactionInterfaceLog. For import, a caller hands in data with SetDataset
' and then calls SaveImportedDataset. All log calls share one log name, and any Failure entry sets
' Failed for the rest of the object's life.
Namespace SystemSettings
    ''' <summary>
    ''' The TransactionInterfaceScriptObject encapsulates the http://en.wikipedia.org/wiki/Business_object as a means of 
    ''' getting data into/out of the transaction interface system from SAGE.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TransactionInterfaceScriptObject

#Region "Declarations"
        ''' <summary>
        ''' Created in every constructor from the caller's user name and connection string; every
        ''' database read and write in this class goes through it.
        ''' </summary>
        Private m_objBusinessObject As TransactionInterface
        Private m_UserName As String
        Private m_ConnectString As String
        ''' <summary>
        ''' Starts as Nothing and is replaced by the value each log insert returns, so successive
        ''' log entries are passed the same name; setting LogName beforehand supplies the first one.
        ''' </summary>
        Private m_Name As String = Nothing
        Private m_TransactionInterfaceID As Integer
        Private m_TransactionInterfaceTypeID As enuInterfaceType
        Private m_FolderName As String
        Private m_ApplicationFileName As String
        Private m_ExecutableFile As String
        Private m_FileUserName As String
        Private m_Password As String
        Private m_Data As DataSet
        ''' <summary>
        ''' Late-bound, so Show, Status, MaxProgressValue and ProgressValue are resolved at run
        ''' time; when it is Nothing, all progress updates are skipped.
        ''' </summary>
        Private m_Progress As Object
        Private m_ImportFileName As String
        Private m_ReferenceID As Integer
        Private m_ReferenceName As String
        Private m_ReferenceID2 As Integer
        ''' <summary>
        ''' Only ever set to True and never cleared, so once any Failure entry is logged, Failed
        ''' stays True until a new instance is made.
        ''' </summary>
        Private m_Failed As Boolean = False
        Public ReadOnly Property Failed As Boolean
            Get
                Return m_Failed
            End Get
        End Property
        ''' <summary>
        ''' The stored type chooses which read, save and export-marking calls are made;
        ''' PurchaseOrderEDIImport and RollReferenceEDIImport have no branch in
        ''' GetTransactionsToExport.
        ''' </summary>
        Enum enuInterfaceType
            PurchaseInvoice = 1
            SalesInvoice = 2
            Timesheets = 3
            PurchaseOrder = 4
            PurchaseOrderEDIExport = 5
            PurchaseOrderEDIImport = 6
            RollReferenceEDIImport = 7
        End Enum
        ''' <summary>
        ''' Failure (2) is the value WriteToTransactionInterfaceLog compares its integer log type
        ''' against.
        ''' </summary>
        Private Enum enuLogType
            Success = 1
            Failure = 2
            Information = 3
        End Enum
#End Region

#Region "Class Instansiation"
        ''' <summary>
        ''' Export constructor with a progress display; the integer type ID is converted to
        ''' enuInterfaceType without a range check, and pFileUserName goes to the UserName property,
        ''' not to the user name given to the business object.
        ''' </summary>
        Public Sub New(ByVal pUserName As String, ByVal pConnectString As String, ByVal pTransactionInterfaceID As Integer, ByVal pTransactionInterfaceTypeID As Integer, ByVal pProgress As Object, ByVal pApplicationFileName As String, ByVal pFolder As String, ByVal pExecutableFile As String, ByVal pFileUserName As String, ByVal pPassword As String)
            m_UserName = pUserName
            m_ConnectString = pConnectString
            m_TransactionInterfaceID = pTransactionInterfaceID
            m_TransactionInterfaceTypeID = pTransactionInterfaceTypeID
            m_Progress = pProgress
            ApplicationFileName = pApplicationFileName
            FolderName = pFolder
            ExecutableFile = pExecutableFile
            UserName = pFileUserName
            Password = pPassword
            m_objBusinessObject = New TransactionInterface(m_UserName, m_ConnectString)
        End Sub
        ''' <summary>
        ''' Same as the first constructor but leaves m_Progress as Nothing, so no progress updates
        ''' happen.
        ''' </summary>
        Public Sub New(ByVal pUserName As String, ByVal pConnectString As String, ByVal pTransactionInterfaceID As Integer, ByVal pTransactionInterfaceTypeID As Integer, ByVal pApplicationFileName As String, ByVal pFolder As String, ByVal pExecutableFile As String, ByVal pFileUserName As String, ByVal pPassword As String)
            m_UserName = pUserName
            m_ConnectString = pConnectString
            m_TransactionInterfaceID = pTransactionInterfaceID
            m_TransactionInterfaceTypeID = pTransactionInterfaceTypeID
            ApplicationFileName = pApplicationFileName
            FolderName = pFolder
            ExecutableFile = pExecutableFile
            UserName = pFileUserName
            Password = pPassword
            m_objBusinessObject = New TransactionInterface(m_UserName, m_ConnectString)
        End Sub
        ''' <summary>
        ''' Import constructor: sets the import file name that SaveImportedDataset passes on, leaves
        ''' the application and executable file names as Nothing, and has no progress display.
        ''' </summary>
        Public Sub New(ByVal pUserName As String, ByVal pConnectString As String, ByVal pTransactionInterfaceID As Integer, ByVal pTransactionInterfaceTypeID As Integer, ByVal pFolder As String, ByVal pImportFileName As String, ByVal pFileUserName As String, ByVal pPassword As String)
            m_UserName = pUserName
            m_ConnectString = pConnectString
            m_TransactionInterfaceID = pTransactionInterfaceID
            m_TransactionInterfaceTypeID = pTransactionInterfaceTypeID
            FolderName = pFolder
            ImportFileName = pImportFileName
            UserName = pFileUserName
            Password = pPassword
            m_objBusinessObject = New TransactionInterface(m_UserName, m_ConnectString)
        End Sub
#End Region

#Region "Properties"
        Public Property LogName As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Public Property ExecutableFile As String
            Get
                Return m_ExecutableFile
            End Get
            Set(ByVal value As String)
                m_ExecutableFile = value
            End Set
        End Property
        Public Property FolderName As String
            Get
                Return m_FolderName
            End Get
            Set(ByVal value As String)
                m_FolderName = value
            End Set
        End Property
        Public Property ImportFileName As String
            Get
                Return m_ImportFileName
            End Get
            Set(ByVal value As String)
                m_ImportFileName = value
            End Set
        End Property
        Public Property ReferenceID As Integer
            Get
                Return m_ReferenceID
            End Get
            Set(ByVal value As Integer)
                m_ReferenceID = value
            End Set
        End Property
        Public Property ReferenceName As String
            Get
                Return m_ReferenceName
            End Get
            Set(ByVal value As String)
                m_ReferenceName = value
            End Set
        End Property
        Public Property ReferenceID2 As Integer
            Get
                Return m_ReferenceID2
            End Get
            Set(ByVal value As Integer)
                m_ReferenceID2 = value
            End Set
        End Property
        Public Property ApplicationFileName As String
            Get
                Return m_ApplicationFileName
            End Get
            Set(ByVal value As String)
                m_ApplicationFileName = value
            End Set
        End Property
        ''' <summary>
        ''' Reads and writes m_FileUserName, which is separate from m_UserName used for database
        ''' access.
        ''' </summary>
        Public Property UserName As String
            Get
                Return m_FileUserName
            End Get
            Set(ByVal value As String)
                m_FileUserName = value
            End Set
        End Property
        Public Property Password As String
            Get
                Return m_Password
            End Get
            Set(ByVal value As String)
                m_Password = value
            End Set
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Reads the rows to export for the current interface type into m_Data and returns them;
        ''' when a progress display is set, the returned set must contain a table named
        ''' UngroupedData, since its row count becomes the progress maximum.
        ''' </summary>
        Public Function GetTransactionsToExport() As DataSet
            Try
                'update progress bar
                If Not IsNothing(m_Progress) Then
                    m_Progress.Show()
                    m_Progress.Status = "Reading Transactions from the database"
                End If
                'switch which Transaction table we read from
                Select Case m_TransactionInterfaceTypeID
                    Case enuInterfaceType.PurchaseInvoice
                        m_Data = m_objBusinessObject.GetPurchaseInvoiceTransactions
                    Case enuInterfaceType.SalesInvoice
                        m_Data = m_objBusinessObject.GetSalesInvoiceTransactions
                    Case enuInterfaceType.Timesheets
                        m_Data = m_objBusinessObject.GetTimesheetTransactions
                    Case enuInterfaceType.PurchaseOrder
                        m_Data = m_objBusinessObject.GetPurchaseOrderTransactions
                    Case enuInterfaceType.PurchaseOrderEDIExport
                        ' ReferenceID must be set before this call, since it is the argument
                        ' passed for the EDI read.
                        m_Data = m_objBusinessObject.GetPurchaseOrderForEDI(m_ReferenceID)
                End Select
                'update progress bar
                If Not IsNothing(m_Progress) Then
                    ' For a type with no branch above, m_Data keeps whatever it held before, which
                    ' may be Nothing.
                    m_Progress.MaxProgressValue = m_Data.Tables("UngroupedData").Rows.Count
                    m_Progress.Status = m_Progress.MaxProgressValue & " records to process"
                End If
                Return m_Data
            Catch ex As Exception
                ' Rethrows as a plain Exception carrying only the message, so callers cannot catch
                ' by the original exception type.
                Throw New Exception(ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Must be called before SaveImportedDataset; only the reference to the set is stored, so
        ''' later changes to it by the caller are seen here.
        ''' </summary>
        Public Sub SetDataset(ByVal pImportedData As DataSet)
            m_Data = pImportedData
        End Sub
        ''' <summary>
        ''' Saves m_Data in a single call together with the interface type, the three reference
        ''' values and the import file name; does nothing when no data was set or its first table is
        ''' empty.
        ''' </summary>
        Public Sub SaveImportedDataset()
            Try
                ' Tables(0) is read directly, so a set with no tables raises an error that is
                ' rethrown as a plain Exception.
                If Not m_Data Is Nothing AndAlso m_Data.Tables(0).Rows.Count > 0 Then
                    'we batch add all of the records so we don't get a locking issue
                    m_objBusinessObject.SaveTransactionImport(m_Data, m_TransactionInterfaceTypeID, m_ReferenceID, m_ReferenceName, m_ReferenceID2, m_ImportFileName)
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Marks one exported transaction; for EDI purchase order exports the amendment is
        ''' incremented instead of calling SetTransactionToExported on the business object.
        ''' </summary>
        Public Sub SetTransactionToExported(ByVal pID As Integer)
            Try
                Select Case m_TransactionInterfaceTypeID
                    Case enuInterfaceType.PurchaseOrderEDIExport
                        m_objBusinessObject.IncrementPurchaseOrderEDIAmendment(pID)
                    Case Else
                        m_objBusinessObject.SetTransactionToExported(pID, m_TransactionInterfaceTypeID)
                End Select
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub
        Sub WriteToTransactionInterfaceLog(ByVal pID As Integer, ByVal pLogTypeID As Integer, ByVal pLogEntry As String)
            Try
                ' A new log object is created on every call; the name returned by Insert is kept
                ' in m_Name and passed into the next Insert, chaining entries under one name.
                Dim objTransactioninterfaceLog As New TransactionInterfaceLog(m_UserName, m_ConnectString)
                'log it 
                m_Name = objTransactioninterfaceLog.Insert(pID, m_TransactionInterfaceID, pLogTypeID, pLogEntry, m_Name)
                'update progress bar
                If Not IsNothing(m_Progress) Then
                    ' Progress moves only for nonzero IDs not above the maximum; for example, with
                    ' a maximum of 10, pID 3 adds one, while pID 0 or 12 leaves the value
                    ' unchanged, though the status text is still rewritten.
                    If pID <> 0 And pID <= m_Progress.MaxProgressValue Then
                        m_Progress.ProgressValue += 1
                    End If
                    m_Progress.Status = "Procesing Row " & m_Progress.ProgressValue.ToString
                End If
                'handle result
                If pLogTypeID = enuLogType.Failure Then
                    ' Log type 2 (Failure) marks the whole run as failed.
                    m_Failed = True
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub
#End Region

    End Class
End Namespace
