Imports System.IO
Public Class Downloads
    ''' <summary>
    ''' Downloads an archive to a temp file, extracts one setup executable into the temp folder,
    ''' starts it with silent arguments and closes the main form. If downloading fails, the download
    ''' page opens in the default browser instead; the same happens if extracting or starting the
    ''' installer fails.
    ''' </summary>
    Public Sub DownloadAndInstallLatestVersionOfDatabaseHealth()
        Try
            Dim projectDirectory As String = Path.GetTempPath()
            ' A new GUID each run keeps the archive name unique, so repeated runs never write the
            ' same file.
            Dim fileName As String = projectDirectory & "DatabaseHealthInstall_" & Guid.NewGuid().ToString() & ".zip"

            Dim urlBuilder As New UriBuilder()
            urlBuilder.Host = "vendor.example"
            urlBuilder.Path = "/LatestInstaller.zip"

            Dim request As Net.HttpWebRequest = Net.WebRequest.Create(urlBuilder.Uri)
            request.AllowAutoRedirect = True

            Dim request2 As Net.HttpWebRequest = Net.WebRequest.Create("https://vendor.example/LatestInstaller.zip")

            ' Default value is 100,000 milliseconds (100 seconds).
            request2.Timeout = 10000

            Dim response As Net.HttpWebResponse = Nothing
            Dim data As IO.Stream = Nothing
            Dim second As FileStream = Nothing

            Try
                ' For an HTTP request, cast the WebResponse to the derived HttpWebResponse.
                response = request2.GetResponse()

                data = response.GetResponseStream()

                second = New FileStream(fileName, FileMode.Create)
                ' 0 To 255 gives a 256-byte buffer; each pass writes only bytesRead bytes, and the
                ' loop ends when Read returns 0 at end of stream.
                Dim readBytes(0 To 255) As Byte
                Dim bytesRead As Integer = data.Read(readBytes, 0, readBytes.Length)
                Do While bytesRead > 0
                    second.Write(readBytes, 0, bytesRead)
                    bytesRead = data.Read(readBytes, 0, readBytes.Length)
                Loop
            Finally
                ' Each stream is closed only if it was created, so a failure partway still
                ' releases whatever was opened.
                If second IsNot Nothing Then second.Close()

                ' You must always close the response stream when you are done with it.
                If data IsNot Nothing Then data.Close()

                If response IsNot Nothing Then response.Close()
            End Try

            ' Extracting only the DatabaseHealthSetup.exe file from the Zip file to a file.

            Try
                Using zipArchive As IO.Compression.ZipArchive = IO.Compression.ZipFile.Open(fileName, IO.Compression.ZipArchiveMode.Read)
                    ' GetEntry returns Nothing when the entry is absent, making the Open call
                    ' below throw and route to the browser fallback.
                    Dim zipArchiveEntry As IO.Compression.ZipArchiveEntry = zipArchive.GetEntry("DatabaseHealthSetup.exe")
                    Using br As BinaryReader = New BinaryReader(zipArchiveEntry.Open)
                        ' The target name is fixed, so each run overwrites the copy extracted
                        ' earlier.
                        System.IO.File.WriteAllBytes(Path.GetTempPath() & "DatabaseHealthSetup.exe", ReadAllBytes(br))
                    End Using
                End Using

                ' Process.Start does not wait, so the form closes while the installer is still
                ' running.
                System.Diagnostics.Process.Start(Path.GetTempPath() & "DatabaseHealthSetup.exe", "/silent /NORESTART")

                MainForm.Close()
            Catch ex As Exception ' File in use
                System.Diagnostics.Process.Start("https://vendor.example/download")
            End Try
        Catch ex As Exception
            ' Most likely a connection failure
            System.Diagnostics.Process.Start("https://vendor.example/download")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the reader into memory until Read returns 0; the bound 4096 gives a 4097-byte buffer,
    ''' and only the count actually read is written each pass.
    ''' </summary>
    Function ReadAllBytes(ByVal reader As BinaryReader) As Byte()
        Using ms As MemoryStream = New MemoryStream()
            Dim buffer(4096) As Byte
            Dim count As Integer
            Do
                count = reader.Read(buffer, 0, buffer.Length)
                If count > 0 Then
                    ms.Write(buffer, 0, count)
                End If
            Loop While (count <> 0)
            Return ms.ToArray()
        End Using
    End Function
End Class
