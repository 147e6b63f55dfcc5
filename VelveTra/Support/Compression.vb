' Converts strings and data sets to and from raw Deflate-compressed byte arrays. Strings go
' through UTF-8. Data sets are written with BinaryFormatter in binary remoting format. Both
' decompressors read the stream in chunks, because the compressed data does not say how long the
' output is. DeCompressToDataSet restricts which types the formatter may load through the nested
' binder. The output is raw Deflate without a GZip header, so it cannot be read by the GZip-based
' DocumentCompresssion.
Option Explicit On
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data

Namespace Support
    Public Class Compression

        'Compression
        Const BUFFER_SIZE As Integer = 8196

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Closing the DeflateStream writes the final compressed block and closes the memory
        ''' stream. MemoryStream.ToArray still works after close, so the full output is returned.
        ''' </summary>
        Public Shared Function Compress(ByVal pstrXML As String) As Byte()

            'Compress the passed in string into a byte array
            Dim arrBytes As Byte() = Encoding.UTF8.GetBytes(pstrXML)
            Dim objMemStream As New MemoryStream()
            Dim objCompressionStream As New DeflateStream(objMemStream, CompressionMode.Compress)

            objCompressionStream.Write(arrBytes, 0, arrBytes.Length)
            objCompressionStream.Flush()
            objCompressionStream.Close()

            Return objMemStream.ToArray

        End Function

        ''' <summary>
        ''' Serialises the data set into one memory stream, then deflates those bytes into a second
        ''' stream. Setting RemotingFormat to Binary must happen before Serialize for it to take
        ''' effect.
        ''' </summary>
        Public Shared Function Compress(ByVal pobjDS As DataSet) As Byte()

            'Compress the passed in dataset into a byte array
            Dim objFormatter As New BinaryFormatter()
            Dim objMemStream2 As New MemoryStream()
            Dim objMemStream As New MemoryStream()
            Dim objCompressionStream As New DeflateStream(objMemStream, CompressionMode.Compress)
            Dim arrBytes As Byte()

            'write the dataset to memory
            pobjDS.RemotingFormat = SerializationFormat.Binary
            objFormatter.Serialize(objMemStream2, pobjDS)
            arrBytes = objMemStream2.ToArray
            objCompressionStream.Write(arrBytes, 0, arrBytes.Length)
            objCompressionStream.Flush()
            objCompressionStream.Close()

            Return objMemStream.ToArray

        End Function

        ''' <summary>
        ''' Inflates the bytes into a single array. The loop collects each read as a chunk, then the
        ''' second loop copies the chunks end to end into an array of the exact total size.
        ''' </summary>
        Public Shared Function DeCompressToByteArray(ByVal parrXML As Byte()) As Byte()

            Const intBufferMax As Integer = BUFFER_SIZE
            Dim intBytesRead As Integer
            Dim arrBuffer() As Byte = New Byte(intBufferMax - 1) {}
            Dim arrTemp() As Byte
            Dim arrReturn() As Byte
            Dim arrByteChunks As New ArrayList
            Dim objByteArray As Byte()
            Dim intTotalBytesRead As Integer
            Dim objStream As DeflateStream

            intBytesRead = 0
            intTotalBytesRead = 0

            Dim objMemStream As MemoryStream = New MemoryStream(parrXML)
            objStream = New DeflateStream(objMemStream, CompressionMode.Decompress)

            'Read from stream - read this way because compression library doesn't give you actual size of data
            intBytesRead = objStream.Read(arrBuffer, 0, intBufferMax)
            Do While (intBytesRead > 0)

                ' A full buffer is stored as is, and a new buffer is allocated because the chunk
                ' list holds a reference to the old one. A short read is copied into a trimmed
                ' array instead. For example, 20000 output bytes read 8196 at a time give chunks
                ' of 8196, 8196 and 3608.
                If intBytesRead = intBufferMax Then
                    arrByteChunks.Add(arrBuffer)
                    arrBuffer = New Byte(intBufferMax - 1) {}
                Else
                    ReDim arrTemp(intBytesRead - 1)
                    Array.Copy(arrBuffer, 0, arrTemp, 0, intBytesRead)
                    arrByteChunks.Add(arrTemp)
                End If

                'Increment our count of total bytes
                intTotalBytesRead = intTotalBytesRead + intBytesRead

                intBytesRead = objStream.Read(arrBuffer, 0, intBufferMax)
            Loop

            'Put it all together
            ReDim arrReturn(intTotalBytesRead - 1)
            intBytesRead = 0
            For Each objByteArray In arrByteChunks
                Array.Copy(objByteArray, 0, arrReturn, intBytesRead, objByteArray.Length)
                intBytesRead = intBytesRead + objByteArray.Length
            Next

            Return arrReturn

        End Function

        ''' <summary>
        ''' Decodes the inflated bytes as UTF-8, matching the encoding Compress(String) uses.
        ''' </summary>
        Public Shared Function DeCompressToString(ByVal parrXML As Byte()) As String

            Dim arrBytes As Byte()

            arrBytes = DeCompressToByteArray(parrXML)

            Return Encoding.UTF8.GetString(arrBytes)

        End Function

        ''' <summary>
        ''' Uses the same chunked inflate as DeCompressToByteArray, then deserialises the result as
        ''' a data set. The DeflateStream is opened with leaveOpen set to True, so closing it does
        ''' not close the source memory stream.
        ''' </summary>
        Public Shared Function DeCompressToDataSet(ByRef parrBytes As Byte()) As DataSet

            Const intBufferMax As Integer = BUFFER_SIZE
            Dim intBytesRead As Integer
            Dim arrBuffer() As Byte = New Byte(intBufferMax - 1) {}
            Dim arrTemp() As Byte
            Dim arrReturn() As Byte
            Dim arrByteChunks As New ArrayList
            Dim objByteArray As Byte()
            Dim intTotalBytesRead As Integer
            Dim objStream As DeflateStream
            Dim objDS As DataSet
            Dim objMemStream As MemoryStream
            Dim objFormatter As BinaryFormatter
            Dim objMemStream2 As MemoryStream

            intBytesRead = 0
            intTotalBytesRead = 0
            objDS = New DataSet

            objMemStream = New MemoryStream(parrBytes)
            objStream = New DeflateStream(objMemStream, CompressionMode.Decompress, True)
            objMemStream.Seek(0, SeekOrigin.Begin)

            'Read from stream - read this way because compression library doesn't give you actual size of data
            intBytesRead = objStream.Read(arrBuffer, 0, intBufferMax)
            Do While (intBytesRead > 0)

                If intBytesRead = intBufferMax Then
                    arrByteChunks.Add(arrBuffer)
                    arrBuffer = New Byte(intBufferMax - 1) {}
                Else
                    ReDim arrTemp(intBytesRead - 1)
                    Array.Copy(arrBuffer, 0, arrTemp, 0, intBytesRead)
                    arrByteChunks.Add(arrTemp)
                End If

                'Increment our count of total bytes
                intTotalBytesRead = intTotalBytesRead + intBytesRead

                intBytesRead = objStream.Read(arrBuffer, 0, intBufferMax)
            Loop

            'Put it all together
            ReDim arrReturn(intTotalBytesRead - 1)
            intBytesRead = 0
            For Each objByteArray In arrByteChunks
                Array.Copy(objByteArray, 0, arrReturn, intBytesRead, objByteArray.Length)
                intBytesRead = intBytesRead + objByteArray.Length
            Next

            objStream.Flush()
            objStream.Close()

            objMemStream2 = New MemoryStream(arrReturn)
            objFormatter = New BinaryFormatter
            ' The binder must be set before Deserialize, so every type named in the stream is
            ' checked before it is loaded.
            objFormatter.Binder = New DataSetSerializationBinder
            objMemStream2.Seek(0, SeekOrigin.Begin)
            objDS.RemotingFormat = SerializationFormat.Binary
            ' The deserialised object replaces the data set created at the top of the method.
            objDS = objFormatter.Deserialize(objMemStream2, Nothing)

            Return objDS

        End Function

        'Limits binary deserialization to the types that make up a binary remoted data set
        Private NotInheritable Class DataSetSerializationBinder
            Inherits SerializationBinder

            ''' <summary>
            ''' Types from the core library allowed besides primitives. Everything in this list is
            ''' either a simple value or a basic collection.
            ''' </summary>
            Private Shared ReadOnly marrCoreTypes As Type() = New Type() {GetType(String), GetType(Decimal), GetType(DateTime), GetType(TimeSpan), GetType(DateTimeOffset), GetType(Guid), GetType(Object), GetType(DBNull), GetType(ArrayList), GetType(Hashtable), GetType(BitArray)}

            ''' <summary>
            ''' Resolves the type named in the stream and allows it only if its innermost element
            ''' type, after removing array levels, comes from the System.Data assembly, or is a
            ''' core-library primitive, one of the listed types, or UnitySerializationHolder. For
            ''' example, Int32() passes as a primitive array, DataTable passes through System.Data,
            ''' and any other type throws SerializationException.
            ''' </summary>
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type

                ' Passing False means an unknown type returns Nothing instead of throwing, so the
                ' next check can throw its own message.
                Dim objType As Type = Type.GetType(typeName & ", " & assemblyName, False)
                If objType Is Nothing Then
                    Throw New SerializationException("Unable to resolve type " & typeName)
                End If

                Dim objElement As Type = objType
                Do While objElement.IsArray
                    objElement = objElement.GetElementType()
                Loop

                If objElement.Assembly Is GetType(DataSet).Assembly Then
                    Return objType
                End If

                If objElement.Assembly Is GetType(Object).Assembly AndAlso (objElement.IsPrimitive OrElse Array.IndexOf(marrCoreTypes, objElement) >= 0 OrElse objElement.FullName = "System.UnitySerializationHolder") Then
                    Return objType
                End If

                Throw New SerializationException("Type not permitted in data set stream: " & typeName)

            End Function

        End Class

    End Class
End Namespace
