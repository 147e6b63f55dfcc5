' Wraps one stored procedure call that runs either directly against SQL Server or, when the
' connection string contains "http", through a remote web service that receives the call as an XML
' document. The constructor either opens the connection and prepares a stored procedure command,
' or starts the XML request. The Add overloads then attach typed parameters, as SqlParameters on
' the command or as Parameter elements in the XML. One Execute call returns a DataSet, reader,
' scalar, XML string or byte stream. Deadlock errors on the direct path are retried once after
' LogDeadlock. Whether the web service uses compression is decided once per process and shared by
' all instances.
Imports System.Data.SqlClient
Imports System.Web.Services.Protocols
Imports System.Security.Cryptography.X509Certificates
Imports System.IO

Namespace Support
Public Class Database

    ''' <summary>
    ''' Chooses the path that every Add and Execute takes; it is set once in the constructor, from
    ''' whether the connection string contains "http".
    ''' </summary>
    Enum ConnectionType
        SQLConnection
        WSConnection
    End Enum

    ''' <summary>
    ''' Selects what Execute(ResultType) returns; DataReader works only on the direct SQL path and
    ''' throws on the web service path.
    ''' </summary>
    Enum ResultType
        DataSet
        DataReader
        Scalar
        Xml
    End Enum


	'Connection Variables
    Private mstrConnectString As String = ""
    ''' <summary>
    ''' Created and opened in the constructor only for SQL connections; it stays Nothing in web
    ''' service mode, and Dispose relies on that to skip cleanup.
    ''' </summary>
    Private mobjConnection As SqlConnection
    ''' <summary>
    ''' Stored procedure command named by the constructor's tstrName; the Add overloads fill its
    ''' Parameters and Execute(ResultType) disposes it afterwards.
    ''' </summary>
    Private mobjCommand As SqlCommand
	Private mblnExternalConnection As Boolean = False

	'Xml variables for Web Service call
    Public m_XMLRootTag As String = "root"
    ''' <summary>
    ''' Request document for the web service: a Command root holding one Procedure element followed
    ''' by one Parameter element per Add call; Execute sends its InnerXml.
    ''' </summary>
    Private oXML As Xml.XmlDocument

	'Dead Lock Logging
    Const cDeadLockFileName As String = "SQLException.Log"
    ''' <summary>
    ''' Milliseconds passed to Thread.Sleep in LogDeadlock before a retry, so 5000 is a five-second
    ''' wait.
    ''' </summary>
    Const cDeadLockRetryWait As Integer = 5000

	'Used for web service parameters
    Private oElement As Xml.XmlNode
    ''' <summary>
    ''' oElement and oAttribute are scratch nodes reused by the constructor and AddXmlParameter;
    ''' each call overwrites them.
    ''' </summary>
    Private oAttribute As Xml.XmlAttribute
    Private mConnectionType As ConnectionType
    ''' <summary>
    ''' Shared by all instances; while it is Nothing, LogDeadlock writes nothing and also skips its
    ''' wait.
    ''' </summary>
    Public Shared Property LogFileFolder As String
    Private mblnLogDeadlock As Boolean = True
    ''' <summary>
    ''' Seconds, the unit SqlCommand.CommandTimeout uses. It is copied to the command at
    ''' construction and again at the start of each Execute(ResultType), so a later change through
    ''' CommandTimeout still applies there.
    ''' </summary>
    Private mintCommandTimeout As Integer = 1800
	
    ''' <summary>
    ''' Nothing until the first web service call asks the service through
    ''' CheckForWebServiceCompression; after that, every instance in the process reuses the answer.
    ''' </summary>
    Public Shared Property UseWebServiceCompression As Boolean?

    Public Property CommandTimeout As Integer
        Get
            Return mintCommandTimeout
        End Get
        Set(value As Integer)
            mintCommandTimeout = value
        End Set
    End Property

    '****************************************************
	'Database: New
	'****************************************************
    Public Sub New(ByVal tstrName As String, ByVal tstrConnectString As String, Optional ByVal tblnLogDeadlock As Boolean = True)
		Dim oXMLRootElement As System.Xml.XmlElement

		' The outer handler disposes whatever was opened before rethrowing, so a failed
		' constructor does not leave the connection open.
		Try

			mConnectionType = ConnectionType.SQLConnection
            ' This is stored before the empty-string default below is applied, so
            ' mstrConnectString keeps the caller's value while the connection itself uses the
            ' default.
            mstrConnectString = tstrConnectString
            mblnLogDeadlock = tblnLogDeadlock

            If tstrConnectString = "" Then
                tstrConnectString = "Data Source=(local);Integrated Security=SSPI;Connect Timeout=60;Initial Catalog=lorvivia"
            End If

			' Check for Web Service connection
			If tstrConnectString.IndexOf("http") <> -1 Then
				' Any occurrence of "http" anywhere in the string selects this path, so an https
				' address matches too.
				mConnectionType = ConnectionType.WSConnection
			End If

			Try

				If mConnectionType = ConnectionType.SQLConnection Then

					mobjConnection = New SqlConnection(tstrConnectString)

                    Try
                        mobjConnection.Open()

                    Catch tobjException As SqlException
                        ' Only this error number triggers the DatabaseExists follow-up, which
                        ' tells a missing database apart from a rejected login; in both cases the
                        ' caller gets a plain Exception instead of the SqlException.
                        If tobjException.Number = 4060 Then
                            'Database either does not exist or login failed
                            'Check which to return a user feidly errror
                            If DatabaseExists(tstrConnectString) = False Then
                                Dim oException As New Exception("Cannot open the database.  Database does not exist.")
                                Throw oException
                            Else
                                'Must be the user dose not have permission
                                Dim oException As New Exception("Cannot open the database.  Login fails.")
                                Throw oException
                            End If
                        Else
                            'Log the error and throw the SQLException
                            [Global].Log(tobjException.Message, "Database.New()")
                            Throw tobjException

                        End If
                    End Try

                    ' Only created once the connection opened; the Add overloads attach parameters
                    ' to it afterwards.
                    mobjCommand = New SqlCommand

                        With mobjCommand
                            .Connection = mobjConnection
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = tstrName
                            .CommandTimeout = mintCommandTimeout
                        End With
                Else
                    oXML = New Xml.XmlDocument

                    ' Web service mode opens no connection. It starts the request document, for
                    ' example <Command><Procedure Name="GetOrders"/></Command>, which
                    ' AddXmlParameter then extends.
                    oXMLRootElement = oXML.CreateElement("Command")

                    oXML.AppendChild(oXMLRootElement)

                    oElement = oXML.CreateElement("Procedure")
                    oAttribute = oXML.CreateAttribute("Name")
                    oAttribute.Value = tstrName
                    oElement.Attributes.Append(oAttribute)

                    oXML.DocumentElement.AppendChild(oElement)

				End If

			Catch tobjException As Exception
				[Global].Log(tobjException.Message, "Database.New()")
				Throw tobjException
			End Try

		Catch tobjException As Exception
            Dispose()
			Throw tobjException
		End Try

    End Sub

	'****************************************************
	'Database: Dispose
	'****************************************************
    Public Sub Dispose()

        ' Acts only when a SQL connection exists; in web service mode mobjConnection is Nothing,
        ' so the call does nothing.
        If (Not mobjConnection Is Nothing And Not mblnExternalConnection) Then

            Try

                If Not mobjCommand Is Nothing Then
                    mobjCommand.Dispose()
                    mobjCommand = Nothing
                End If

                ' Errors from closing are logged and swallowed, and the Finally still disposes the
                ' connection.
                mobjConnection.Close()

            Catch tobjException As Exception
                [Global].Log(tobjException.Message, "Database.Dispose()")

            Finally
                If mConnectionType = ConnectionType.SQLConnection Then
                    mobjConnection.Dispose()
                    mobjConnection = Nothing
                End If
            End Try
        End If

    End Sub

	'****************************************************
	'Database: Add
	'****************************************************
    Public Sub Add(ByVal astrName As String, ByVal ablnValue As Boolean)

        Dim lparParameter As SqlParameter

        Try

            If mConnectionType = ConnectionType.SQLConnection Then
                ' CInt(True) is -1 in Visual Basic, so the Bit parameter is given -1 or 0.
                lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.Bit)
                lparParameter.Value = CInt(ablnValue)
            Else
                ' Math.Abs turns VB's -1 for True into 1, so the service receives "1" or "0".
                AddXmlParameter(astrName, Math.Abs(CInt(ablnValue)).ToString, "Boolean")
            End If

        Catch tobjException As Exception
            [Global].Log(tobjException.Message, "Database.Add()")
            Throw tobjException

        Finally
            lparParameter = Nothing
        End Try

    End Sub

	'****************************************************
	'Database: Add
	'****************************************************
    Public Sub Add(ByVal astrName As String, ByVal adtmValue As Date)

        Dim lparParameter As SqlParameter

        Try

            If mConnectionType = ConnectionType.SQLConnection Then
                lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.DateTime)
                lparParameter.Value = adtmValue
            Else
                ' Date.ToString follows the current culture, so the text sent depends on the
                ' machine's regional settings; Double values at the later overload behave the same
                ' way.
                AddXmlParameter(astrName, adtmValue.ToString, "Date")
            End If

        Catch tobjException As Exception
            [Global].Log(tobjException.Message, "Database.Add()")
            Throw tobjException

        Finally
            lparParameter = Nothing
        End Try

    End Sub

	'****************************************************
	'Database: Add
	'****************************************************
    Public Sub Add(ByVal astrName As String, ByVal aGUID As Guid)

        Dim lparParameter As SqlParameter

        Try

            If mConnectionType = ConnectionType.SQLConnection Then
                lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.UniqueIdentifier)
                lparParameter.Value = aGUID
            Else
                AddXmlParameter(astrName, aGUID.ToString, "GUID")
            End If

        Catch tobjException As Exception
            [Global].Log(tobjException.Message, "Database.Add()")
            Throw tobjException

        Finally
            lparParameter = Nothing
        End Try

    End Sub

	'****************************************************
	'Database: Add
	'****************************************************
    Public Sub Add(ByVal astrName As String, ByVal aintValue As Integer)

        Dim lparParameter As SqlParameter

        Try

            If mConnectionType = ConnectionType.SQLConnection Then
                lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.Int)
                lparParameter.Value = aintValue
            Else
                AddXmlParameter(astrName, aintValue.ToString, "Integer")
            End If

        Catch tobjException As Exception
            [Global].Log(tobjException.Message, "Database.Add()")
            Throw tobjException

        Finally
            lparParameter = Nothing
        End Try

    End Sub

	'****************************************************
	'Database: Add
	'****************************************************
    Public Sub Add(ByVal astrName As String, ByVal adblValue As Double)

        Dim lparParameter As SqlParameter

        Try

            If mConnectionType = ConnectionType.SQLConnection Then
                lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.Float)
                lparParameter.Value = adblValue
            Else
                AddXmlParameter(astrName, adblValue.ToString, "Double")
            End If

        Catch tobjException As Exception
            [Global].Log(tobjException.Message, "Database.Add()")
            Throw tobjException

        Finally
            lparParameter = Nothing
        End Try

    End Sub

	'****************************************************
	'Database: Add
	'****************************************************
    Public Sub Add(ByVal astrName As String, ByVal astrValue As String)

        Dim lparParameter As SqlParameter

        Try

            ' A Nothing string adds no parameter on either path, so the procedure gets whatever it
            ' does for an omitted parameter.
            If Not astrValue Is Nothing Then
                If mConnectionType = ConnectionType.SQLConnection Then
                    'Checks string to see if we will exceed 8000 characters
                    'If so use NText
                    Dim StringLength As Integer = astrValue.Length
                    ' Up to 8000 characters uses NVarChar sized to the value's length. For
                    ' example, 8000 characters gives NVarChar(8000), while 8001 switches to NText.
                    If StringLength >= 0 AndAlso StringLength <= 8000 Then
                        lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.NVarChar, astrValue.Length)
                    Else
                        lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.NText, astrValue.Length)
                    End If
                    lparParameter.Value = astrValue
                Else
                    AddXmlParameter(astrName, astrValue, "String")
                End If
            End If

        Catch tobjException As Exception
            [Global].Log(tobjException.Message, "Database.Add()")
            Throw tobjException

        Finally
            lparParameter = Nothing
        End Try

    End Sub

    '****************************************************
    'Database: AddVarchar
    'Add String Varchar instead of Nvarchar
    '****************************************************
    Public Sub AddVarchar(ByVal astrName As String, ByVal astrValue As String)

        Dim lparParameter As SqlParameter

        Try

            If Not astrValue Is Nothing Then
                If mConnectionType = ConnectionType.SQLConnection Then
                    'Checks string to see if we will exceed 8000 characters
                    'If so use Text
                    Dim StringLength As Integer = astrValue.Length
                    ' Uses the same 8000-character split as Add(String), but with VarChar and
                    ' Text. On the web service path the Type is still "String", so the service
                    ' gets the same element it would get from Add(String).
                    If StringLength >= 0 AndAlso StringLength <= 8000 Then
                        lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.VarChar, astrValue.Length)
                    Else
                        lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.Text, astrValue.Length)
                    End If
                    lparParameter.Value = astrValue
                Else
                    AddXmlParameter(astrName, astrValue, "String")
                End If
            End If

        Catch tobjException As Exception
            [Global].Log(tobjException.Message, "Database.AddVarchar()")
            Throw tobjException

        Finally
            lparParameter = Nothing
        End Try

    End Sub

	'****************************************************
	'Database: Add Byte Array
	'****************************************************
    Public Sub Add(ByVal astrName As String, ByVal aobjBuffer As Byte())

        Dim lparParameter As SqlParameter

        Try
            If mConnectionType = ConnectionType.SQLConnection Then
                ' The size comes from aobjBuffer.Length, so a Nothing buffer throws here; unlike
                ' the other Add overloads, failures are rethrown without calling Log.
                lparParameter = mobjCommand.Parameters.Add(astrName, SqlDbType.Image, aobjBuffer.Length)
                lparParameter.Value = aobjBuffer
            Else
                ' Binary data travels as Base64 text in the Value attribute.
                AddXmlParameter(astrName, Convert.ToBase64String(aobjBuffer), "ByteArray")
            End If

        Catch tobjException As Exception
            Throw tobjException
        Finally
            lparParameter = Nothing
        End Try

    End Sub

	'****************************************************
	'Database: Execute
	'****************************************************
    Public Function Execute(ByVal aintResultType As ResultType, Optional ByVal ablnTransaction As Boolean = False, Optional ByVal ablnReturnRecords As Boolean = True) As Object


		' Runs the prepared call and returns an Object whose type follows aintResultType. The web
		' service branches return from inside the Select, so the commit and blnReaderReturned
		' steps below run only on the SQL path.
		Dim tobjDataReader As SqlDataReader = Nothing
		Dim oResult As Object = Nothing
		Dim oDataSet As DataSet
		Dim oDataAdaptor As SqlDataAdapter = Nothing
		Dim oTransaction As SqlTransaction = Nothing
		Dim oError() As String
		Dim oWS As VelveTra.SelvaTo.BrivoRixRemoteConnection
		Dim strXML As String = ""
		Dim blnReaderReturned As Boolean = False

		Try
			If mConnectionType = ConnectionType.SQLConnection Then
				' A transaction then overrides this timeout with 0, which SqlCommand treats as no
				' limit.
				mobjCommand.CommandTimeout = mintCommandTimeout
				If ablnTransaction Then
					oTransaction = mobjConnection.BeginTransaction()
					mobjCommand.Transaction = oTransaction
					mobjCommand.CommandTimeout = 0
				End If
			End If

			Select Case aintResultType

				Case ResultType.DataReader

					If mConnectionType = ConnectionType.SQLConnection Then
						Try
							' CloseConnection ties the connection's lifetime to the reader,
							' because the Finally skips disposal when a reader is returned.
							oResult = mobjCommand.ExecuteReader(CommandBehavior.CloseConnection)
						Catch ex As Exception
							' Error 1205 in the first error entry gets exactly one retry after
							' LogDeadlock; a second failure goes to the outer handler. Other
							' SqlExceptions are logged with the forced wait turned off and then
							' rethrown.
							If TypeOf (ex) Is SqlException AndAlso CType(ex, SqlException).Errors.Count > 0 AndAlso
								CType(ex, SqlException).Errors(0).Number = 1205 Then
								LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message)
								oResult = mobjCommand.ExecuteReader(CommandBehavior.CloseConnection)
							ElseIf TypeOf (ex) Is SqlException Then
								LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message, False)
								Throw ex
							Else
								Throw ex
							End If
						End Try
					Else
						Throw New Exception("Sorry you can not peform a DataReader via a Web Service as this feature has not been implemented.")
					End If
				Case ResultType.DataSet

					If mConnectionType = ConnectionType.SQLConnection Then
						oDataAdaptor = New SqlDataAdapter
						oDataSet = New DataSet

						oDataAdaptor.SelectCommand = mobjCommand
						' With ablnReturnRecords False, the adapter fills a table named temp,
						' passing 0 as both the start and maximum record counts; this branch makes
						' no deadlock retry.
						If ablnReturnRecords = False Then
							oDataAdaptor.Fill(oDataSet, 0, 0, "temp")
						Else
							Try
								oDataAdaptor.Fill(oDataSet)
							Catch ex As Exception
								If TypeOf (ex) Is SqlException AndAlso CType(ex, SqlException).Errors.Count > 0 AndAlso
									CType(ex, SqlException).Errors(0).Number = 1205 Then
									LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message)
									oDataAdaptor.Fill(oDataSet)
								ElseIf TypeOf (ex) Is SqlException Then
									LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message, False)
									Throw ex
								Else
									Throw ex
								End If
							End Try

						End If
						oDataAdaptor = Nothing

						oResult = oDataSet

					Else

						' Each web service call builds a fresh proxy whose Url is the connection
						' string exactly as the constructor received it.
						oWS = New VelveTra.SelvaTo.BrivoRixRemoteConnection
						oWS.Url = mstrConnectString
						CheckForWebServiceCompression(oWS)

						'Proxy
						If VelveTra.Support.Shared.UseProxy Then
							' Proxy settings come from the shared Support.Shared values;
							' credentials are attached only when a user name is set.
							Dim myProxy As New Net.WebProxy(VelveTra.Support.Shared.ProxyServer)
							'set the credentials
							If Not (VelveTra.Support.Shared.ProxyUsername = String.Empty) Then
								Dim myCredentials As New System.Net.NetworkCredential(VelveTra.Support.Shared.ProxyUsername,
								 VelveTra.Support.Shared.ProxyPassword, VelveTra.Support.Shared.ProxyDomain)
								myProxy.Credentials = myCredentials
							End If
							oWS.Proxy = myProxy
						End If


						' In compressed mode the request XML goes through Compression.Compress and
						' the returned bytes are unpacked into a DataSet; otherwise the XML string
						' is sent as is.
						If UseWebServiceCompression Then
							Dim CompressedDataSet() As Byte = oWS.ExecuteCompressedDataSet(Compression.Compress(oXML.InnerXml))
							oDataSet = Compression.DeCompressToDataSet(CompressedDataSet)
						Else
							oDataSet = oWS.ExecuteUnCompressedDataSet(oXML.InnerXml)
						End If

						Return oDataSet

					End If

				Case ResultType.Scalar

					If mConnectionType = ConnectionType.SQLConnection Then
						Try
							oResult = mobjCommand.ExecuteScalar
						Catch ex As Exception
							If TypeOf (ex) Is SqlException AndAlso CType(ex, SqlException).Errors.Count > 0 AndAlso
								CType(ex, SqlException).Errors(0).Number = 1205 Then
								LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message)
								oResult = mobjCommand.ExecuteScalar()
							ElseIf TypeOf (ex) Is SqlException Then
								LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message, False)
								Throw ex
							Else
								Throw ex
							End If
						End Try
					Else

						oWS = New VelveTra.SelvaTo.BrivoRixRemoteConnection
						oWS.Url = mstrConnectString
						CheckForWebServiceCompression(oWS)
						'Proxy
						If VelveTra.Support.Shared.UseProxy Then
							Dim myProxy As New Net.WebProxy(VelveTra.Support.Shared.ProxyServer)

							'set the credentials
							If Not (VelveTra.Support.Shared.ProxyUsername = String.Empty) Then
								Dim myCredentials As New System.Net.NetworkCredential(VelveTra.Support.Shared.ProxyUsername,
								 VelveTra.Support.Shared.ProxyPassword, VelveTra.Support.Shared.ProxyDomain)
								myProxy.Credentials = myCredentials
							End If
							oWS.Proxy = myProxy
						End If

						If UseWebServiceCompression Then
							Return oWS.ExecuteCompressedScalar(Compression.Compress(oXML.InnerXml))
						Else
							Return oWS.ExecuteUnCompressedScalar(oXML.InnerXml)
						End If

					End If

				Case ResultType.Xml

					If mConnectionType = ConnectionType.SQLConnection Then

						Try
							tobjDataReader = mobjCommand.ExecuteReader
						Catch ex As Exception
							If TypeOf (ex) Is SqlException AndAlso CType(ex, SqlException).Errors.Count > 0 AndAlso
								CType(ex, SqlException).Errors(0).Number = 1205 Then
								LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message)
								tobjDataReader = mobjCommand.ExecuteReader()
							ElseIf TypeOf (ex) Is SqlException Then
								LogDeadlock(CType(ex, SqlException).Number, CType(ex, SqlException).ErrorCode, ex.Message, False)
								Throw ex
							Else
								Throw ex
							End If
						End Try

						' Concatenates the first column of every row. For example, rows "<a/>" and
						' "<b/>" with the default root tag give "<root><a/><b/></root>".
						While tobjDataReader.Read

							strXML &= tobjDataReader.Item(0).ToString

						End While
						tobjDataReader.Close()

						' Setting m_XMLRootTag to an empty string returns the rows without a
						' wrapper.
						If m_XMLRootTag.Length > 0 Then
							'add a root tag
							strXML = "<" & m_XMLRootTag & ">" & strXML & "</" & m_XMLRootTag & ">"
						End If

						oResult = strXML

					Else
						oWS = New VelveTra.SelvaTo.BrivoRixRemoteConnection
						oWS.Url = mstrConnectString
						CheckForWebServiceCompression(oWS)
						'Proxy
						If VelveTra.Support.Shared.UseProxy Then
							Dim myProxy As New Net.WebProxy(VelveTra.Support.Shared.ProxyServer)

							'set the credentials
							If Not (VelveTra.Support.Shared.ProxyUsername = String.Empty) Then
								Dim myCredentials As New System.Net.NetworkCredential(VelveTra.Support.Shared.ProxyUsername,
								 VelveTra.Support.Shared.ProxyPassword, VelveTra.Support.Shared.ProxyDomain)
								myProxy.Credentials = myCredentials
							End If
							oWS.Proxy = myProxy
						End If

						If UseWebServiceCompression Then
							Return Compression.DeCompressToString(oWS.ExecuteCompressedXML(Compression.Compress(oXML.InnerXml)))
						Else
							Return oWS.ExecuteUnCompressedXML(oXML.InnerXml)
						End If

					End If

			End Select
			' Committed only after the result has been produced; a failure before this point
			' reaches the Exception handler, which rolls back.
			If ablnTransaction Then
				oTransaction.Commit()
			End If

			' Set only after success, so a failed DataReader call still has its command and
			' connection disposed in the Finally.
			blnReaderReturned = (aintResultType = ResultType.DataReader)
			Return oResult

		Catch ex As SoapException

			Dim strText As String
			Dim strSource As String
			Dim strMessage As String

			' The fault text is split on "¦". A message with no separator is logged and rethrown
			' unchanged; otherwise element 3 becomes the new exception's message, with the
			' SoapException as its inner exception.
			oError = ex.Message.Split(CType("¦", Char))

			If oError.Length = 1 Then
				[Global].Log(ex.Message, "Database.Execute()")
				Throw ex
			End If

			'1 is the error source
			strSource = oError(1)
			'2 is the error detail
			strText = oError(2)
			'3 is the error message
			strMessage = oError(3)

			Throw New Exception(strMessage, ex)

		Catch ex As Exception

			' SOAP faults are caught above and never reach this rollback; transactions exist only
			' on the SQL path.
			If ablnTransaction AndAlso Not oTransaction Is Nothing Then
				oTransaction.Rollback()
			End If
			[Global].Log(ex.Message, "Database.Execute()")
			' Messages ending in " ~[number]" become SQLExceptionWithErrorCode with that suffix
			' removed. For example, "Order locked ~[50010]" becomes "Order locked" with
			' SQLErrorCode 50010.
			If TypeOf ex Is SqlException AndAlso ex.Message.EndsWith("]") AndAlso ex.Message.Contains(" ~[") Then
				Throw New SQLExceptionWithErrorCode(ex.Message.Substring(0, ex.Message.LastIndexOf(" ~[")), DirectCast(ex, SqlException))
			Else
				Throw ex
			End If

		Finally
			' After every direct call the command and connection are closed and disposed, so each
			' instance runs its procedure only once. A returned DataReader closes the connection
			' when the caller closes it. Build a new Database for the next call.
			If mConnectionType = ConnectionType.SQLConnection AndAlso Not blnReaderReturned Then
				mobjCommand.Dispose()
				mobjConnection.Close()
				mobjConnection.Dispose()
				If Not tobjDataReader Is Nothing Then
					If Not tobjDataReader.IsClosed Then
						tobjDataReader.Close()
					End If
					tobjDataReader = Nothing
				End If
            End If
		End Try

    End Function
    ''' <summary>
    ''' Streams the first column of each row into aobjOutputStream in 512-byte chunks;
    ''' SequentialAccess lets GetBytes read large values piece by piece. It neither disposes the
    ''' command nor closes the connection, so the caller still needs Dispose.
    ''' </summary>
    Public Sub Execute(ByRef aobjOutputStream As System.IO.Stream)
        ' Output to a stream
        ' Used for Binary document streams
        Dim tobjDataReader As SqlDataReader = Nothing
        ' New Byte(512) gives 513 elements because VB takes the upper bound; each read uses only
        ' 512 of them.
        Dim buffer As Byte() = New Byte(512) {}

        Try
            Dim got As Integer
            Dim ix As Integer

            tobjDataReader = mobjCommand.ExecuteReader(CommandBehavior.SequentialAccess)

            While tobjDataReader.Read()
                ix = 0
                ' The offset advances by 512 each pass until GetBytes returns 0. For example, a
                ' 1300-byte value is written as 512, 512 and 276 bytes.
                got = CInt(tobjDataReader.GetBytes(0, ix, buffer, 0, 512))
                While got > 0
                    aobjOutputStream.Write(buffer, 0, got)
                    ix += 512
                    got = CInt(tobjDataReader.GetBytes(0, ix, buffer, 0, 512))
                End While
            End While
            tobjDataReader.Close()

        Catch tobjException As Exception
            Throw (tobjException)

        Finally
            If mConnectionType = ConnectionType.SQLConnection AndAlso Not tobjDataReader Is Nothing Then
                If Not tobjDataReader.IsClosed Then
                    tobjDataReader.Close()
                End If
                tobjDataReader = Nothing
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Runs the procedure and returns its result sets.
    ''' </summary>
    Public Function Execute() As DataSet
        Return CType(Execute(ResultType.DataSet), DataSet)
    End Function
    ''' <summary>
    ''' Does the same chunked read as Execute(Stream), but collects the bytes in a MemoryStream and
    ''' returns them as one array; also leaves the command and connection for Dispose.
    ''' </summary>
    Public Function ExecuteBytes() As Byte()
        ' Output to a stream
        ' Used for Binary document streams
        Dim tobjDataReader As SqlDataReader = Nothing
        Dim mstream As New MemoryStream()
        Dim buffer As Byte() = New Byte(512) {}

        Try
            Dim got As Integer
            Dim ix As Integer

            ' A timeout of 0 removes the time limit for this call only, overriding CommandTimeout.
            mobjCommand.CommandTimeout = 0

            tobjDataReader = mobjCommand.ExecuteReader(CommandBehavior.SequentialAccess)
            While tobjDataReader.Read()

                ix = 0
                got = CInt(tobjDataReader.GetBytes(0, ix, buffer, 0, 512))
                While got > 0
                    mstream.Write(buffer, 0, got)
                    ix += 512
                    got = CInt(tobjDataReader.GetBytes(0, ix, buffer, 0, 512))
                End While
            End While
            tobjDataReader.Close()

            Return mstream.ToArray()
        Catch tobjException As Exception
            Throw tobjException

        Finally
            If mConnectionType = ConnectionType.SQLConnection AndAlso Not tobjDataReader Is Nothing Then
                If Not tobjDataReader.IsClosed Then
                    tobjDataReader.Close()
                End If
                tobjDataReader = Nothing
            End If
        End Try


    End Function

	Private Sub AddXmlParameter(ByVal tstrName As String, ByVal tstrValue As String, ByVal tstrType As String)
		oElement = oXML.CreateElement("Parameter")
		oAttribute = oXML.CreateAttribute("Name")
		oAttribute.Value = tstrName
		oElement.Attributes.Append(oAttribute)

		oAttribute = oXML.CreateAttribute("Type")
		oAttribute.Value = tstrType
		oElement.Attributes.Append(oAttribute)

		oAttribute = oXML.CreateAttribute("Value")
		oAttribute.Value = tstrValue
		oElement.Attributes.Append(oAttribute)

		oXML.DocumentElement.AppendChild(oElement)

	End Sub

	''' <summary>
	''' Takes the text after "Initial Catalog=" (16 characters) up to the next semicolon or the end
	''' of the string. For example, "Data Source=x;Initial Catalog=Sales;Integrated Security=SSPI"
	''' yields "Sales".
	''' </summary>
	Private Function GetDatabaseFromConnectString(ByVal pConnectionString As String) As String
		Dim pStart As Integer = pConnectionString.IndexOf("Initial Catalog=") + 16
		Dim pEnd As Integer
		If pConnectionString.IndexOf(";", pStart) > 0 Then
			pEnd = pConnectionString.IndexOf(";", pStart)
		Else
			pEnd = pConnectionString.Length
		End If

		Return pConnectionString.Substring(pStart, pEnd - pStart)

	End Function
	''' <summary>
	''' Reconnects with the catalog replaced by Master and looks the name up in SysDatabases. It
	''' returns False only when that query succeeds with no rows; any failure returns True, so the
	''' constructor then reports a failed login.
	''' </summary>
	Private Function DatabaseExists(ByVal pConnectionString As String) As Boolean
		'Used to check whether the database exists or user does not have permission
		Dim oSQLConnection As New SqlConnection
		Dim oSQLDataAdaptor As SqlDataAdapter
		Dim oSQLCommand As SqlCommand
		Dim oDataSet As New DataSet
		Dim strDatabaseName As String = GetDatabaseFromConnectString(pConnectionString)

		Try

			oSQLDataAdaptor = New SqlDataAdapter
			oSQLCommand = New SqlCommand
			pConnectionString = pConnectionString.Replace("Initial Catalog=" & strDatabaseName, "Initial Catalog=Master")
			oSQLConnection.ConnectionString = pConnectionString
			oSQLConnection.Open()

			With oSQLCommand
				.Connection = oSQLConnection
				.CommandType = CommandType.Text
				.CommandText = "select * from SysDatabases WHERE Name = @Name"
				.Parameters.AddWithValue("@Name", strDatabaseName)
			End With

			oSQLDataAdaptor.SelectCommand = oSQLCommand
			oSQLDataAdaptor.Fill(oDataSet)

			If oDataSet.Tables(0).Rows.Count = 0 Then
				Return False
			Else
				Return True
			End If

		Catch ex As Exception
			Return True
		Finally
			oSQLConnection.Dispose()
		End Try

	End Function

	''' <summary>
	''' Appends one tab-separated line per call to SQLException.Log in LogFileFolder, writing a
	''' header first when the file is new, then waits cDeadLockRetryWait before the caller retries.
	''' </summary>
	Private Sub LogDeadlock(pErrorNumber As Integer, pErrorCode As Integer, pErrorText As String, Optional pEnableThreadSleep As Boolean = True)
		' All errors here are swallowed, including an unwritable file; an error before the sleep
		' also skips the wait.
		Try

			Dim oErrorLogFile As StreamWriter
			Dim blnFileExists As Boolean
            Dim strErrorFilePath As String

            ' Both early exits also skip the wait, so with logging off a deadlock retry runs
            ' immediately.
            If mblnLogDeadlock = False Then
                Exit Sub
            End If

            If LogFileFolder Is Nothing Then
                Exit Sub
            End If

            strErrorFilePath = Path.Combine(LogFileFolder, cDeadLockFileName)

            blnFileExists = False

            If File.Exists(strErrorFilePath) Then blnFileExists = True

            oErrorLogFile = New StreamWriter(strErrorFilePath, True)

            If blnFileExists = False Then
                oErrorLogFile.WriteLine("Date and Time   " & vbTab & "Error Number" & vbTab & vbTab & "Error Code" & vbTab & "SQL Command" & vbTab & "Error Text")
            End If

            ' hh is the 12-hour clock with no AM/PM marker, so a morning entry and an evening
            ' entry can show the same time text.
            oErrorLogFile.WriteLine(DateTime.Now.ToString("yyyy-MM-dd hh:mm") & vbTab & pErrorNumber.ToString & vbTab & pErrorCode.ToString & vbTab & mobjCommand.CommandText & vbTab & pErrorText)

            oErrorLogFile.Close()

            ' The wait applies to deadlock retries and also to other SqlExceptions whose text
            ' contains "deadlock"; other errors return at once.
            If pEnableThreadSleep = True OrElse pErrorText.Contains("deadlock") Then
                System.Threading.Thread.Sleep(cDeadLockRetryWait)
            End If

		Catch ex As Exception

		End Try

	End Sub

    ''' <summary>
    ''' Runs on every web service call but asks the service only while the shared flag is Nothing.
    ''' The first time, it also installs ValidateCertificate as the process-wide certificate
    ''' callback, and a Nothing answer becomes False.
    ''' </summary>
    Private Sub CheckForWebServiceCompression(pobjWS As VelveTra.SelvaTo.BrivoRixRemoteConnection)
        If UseWebServiceCompression Is Nothing Then
            Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateCertificate
            UseWebServiceCompression = pobjWS.UseCompression()
        End If
        If UseWebServiceCompression Is Nothing Then
            UseWebServiceCompression = False
        End If
	End Sub

    ''' <summary>
    ''' Accepts a server certificate only when the platform reported no SSL policy errors.
    ''' </summary>
    Private Function ValidateCertificate(sender As Object, certificate As X509Certificate, chain As X509Chain, sslPolicyErrors As Net.Security.SslPolicyErrors) As Boolean
        Return (sslPolicyErrors = Net.Security.SslPolicyErrors.None)
    End Function

End Class
End Namespace
