' Compresses files to GZip bytes and decompresses GZip bytes by routing the data through a
' temporary file under AppPath. Each call builds its own file name from a new GUID. The file is
' deleted once after it is read, and again in Finally, so it is removed on both the normal and the
' exception path. CopyStream is the shared copy loop used in both directions.
Option Explicit On

Imports System.IO
Imports System.IO.Compression
Imports System.Security.AccessControl


Namespace Support
    Public Class DocumentCompresssion

        ''' <summary>
        ''' AppPath is joined directly to the file name, so it must end in a path separator. For
        ''' example, C:\Temp\ gives C:\Temp\tempstream_data_&lt;unique id&gt;.bin.
        ''' </summary>
        Public Shared AppPath As String = String.Empty

        ''' <summary>
        ''' Inflates GZip data by copying it into a temporary file and then reading that file back
        ''' whole. If the file is missing after the copy, an empty array is returned.
        ''' </summary>
        Public Shared Function DecompressStream(ByVal data() As Byte) As Byte()

            ' Every call uses its own file name, so overlapping calls do not read or delete
            ' each other's data.
            Dim strTempStreamFile As String = AppPath + "tempstream_data_" + Guid.NewGuid().ToString("N") + ".bin"

            Try

                Dim outArr As Byte() = New Byte() {}

                Try

                    ' Any error while reading or building the directory access rule is swallowed,
                    ' so decompression continues regardless.
                    Dim dinfo As DirectorySecurity = Directory.GetAccessControl(AppPath)
                    Dim allowAccess As New FileSystemAccessRule(Environment.UserDomainName + "\" + Environment.UserName, FileSystemRights.FullControl, AccessControlType.Allow)
                    dinfo.AddAccessRule(allowAccess)

                Catch ex As Exception

                End Try

                Using ms As New MemoryStream(data)

                    Using fs As FileStream = File.Create(strTempStreamFile)

                        Using gzipstream As New GZipStream(ms, CompressionMode.Decompress)

                            CopyStream(gzipstream, fs)

                            fs.Close()
                            gzipstream.Close()
                            ms.Close()

                        End Using

                    End Using

                End Using

                ' The file is read only after every Using block has closed it, so all decompressed
                ' bytes are on disk by then.
                If File.Exists(strTempStreamFile) Then
                    outArr = File.ReadAllBytes(strTempStreamFile)
                End If

                GC.Collect()
                GC.WaitForPendingFinalizers()

                Try

                    If File.Exists(strTempStreamFile) Then
                        File.Delete(strTempStreamFile)
                    End If

                Catch ex As Exception

                    ' If the first delete fails, the file's attributes are reset to Normal and the
                    ' delete is tried once more. A second failure is ignored.
                    Try
                        File.SetAttributes(strTempStreamFile, FileAttributes.Normal)
                        File.Delete(strTempStreamFile)
                    Catch ex1 As Exception

                    End Try

                End Try

                Return outArr

            Catch ex As Exception

                Throw ex

            Finally

                Try

                    If File.Exists(strTempStreamFile) Then
                        File.Delete(strTempStreamFile)
                    End If

                Catch ex As Exception

                    Try
                        File.SetAttributes(strTempStreamFile, FileAttributes.Normal)
                        File.Delete(strTempStreamFile)
                    Catch ex1 As Exception

                    End Try

                End Try

            End Try

        End Function
        ''' <summary>
        ''' Copies input to output in 32768-byte reads until Read returns 0 or less. Neither stream
        ''' is closed here.
        ''' </summary>
        Public Shared Sub CopyStream(ByVal input As Stream, ByVal output As Stream)

            Dim arrBuff(32767) As Byte
            Dim intByteRead As Integer
            Do
                intByteRead = input.Read(arrBuff, 0, arrBuff.Length)
                If intByteRead <= 0 Then
                    Exit Do
                End If
                output.Write(arrBuff, 0, intByteRead)
            Loop

        End Sub
        ''' <summary>
        ''' GZip-compresses the file at fileName into a temporary file and returns that file's
        ''' bytes. The source is opened read-only.
        ''' </summary>
        Public Shared Function CompressStream(ByVal fileName As String) As Byte()

            Dim strTempStreamFile As String = AppPath + "tempstream_data_" + Guid.NewGuid().ToString("N") + ".bin"

            Try

                Dim DataArray As Byte() = New Byte() {}

                Try

                    Dim dinfo As DirectorySecurity = Directory.GetAccessControl(AppPath)
                    Dim allowAccess As New FileSystemAccessRule(Environment.UserDomainName + "\" + Environment.UserName, FileSystemRights.FullControl, AccessControlType.Allow)
                    dinfo.AddAccessRule(allowAccess)

                Catch ex As Exception

                End Try

                Using original As FileStream = File.Open(fileName, FileMode.Open, FileAccess.Read)

                    Using compressed As FileStream = File.Create(strTempStreamFile)

                        ' The GZipStream must be disposed before the compressed file is read.
                        ' Disposing it writes the GZip trailer, and the later ReadAllBytes runs
                        ' only after this Using block and the file's own Using block have closed.
                        Using gzipstream As New GZipStream(compressed, CompressionMode.Compress)

                            CopyStream(original, gzipstream)


                        End Using

                    End Using

                End Using

                GC.Collect()
                If File.Exists(strTempStreamFile) Then
                    DataArray = File.ReadAllBytes(strTempStreamFile)
                End If

                Try

                    If File.Exists(strTempStreamFile) Then
                        File.Delete(strTempStreamFile)
                    End If

                Catch ex As Exception

                    Try
                        File.SetAttributes(strTempStreamFile, FileAttributes.Normal)
                        File.Delete(strTempStreamFile)
                    Catch ex1 As Exception

                    End Try

                End Try

                Return DataArray

            Catch ex As Exception

                Throw ex

            Finally

                ' Runs on both the normal and the exception path, so the temporary file is still
                ' removed if compression or reading fails.
                Try

                    If File.Exists(strTempStreamFile) Then
                        File.Delete(strTempStreamFile)
                    End If

                Catch ex As Exception

                    Try
                        File.SetAttributes(strTempStreamFile, FileAttributes.Normal)
                        File.Delete(strTempStreamFile)
                    Catch ex1 As Exception

                    End Try

                End Try

            End Try

        End Function

    End Class
End Namespace
