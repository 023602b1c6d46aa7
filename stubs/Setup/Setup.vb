' Stand-in for the setup packaging: the maker builds self-extracting EXE and MSI setups with Windows
' packaging and signing tools, which these machines lack. Here the template file and the APR are
' packed into one ZIP archive, so that the download holds what the code computed. Compiled into the
' helper library (lib/AutoprovHelpers.vbproj), whose types it uses.
Imports System.IO
Imports System.IO.Compression

Namespace AutoprovLibs.v2

    Partial Public Class Setup

        ''' <summary>
        ''' Packs the template and the APR. Unknown: the scheme's EXE (and MSI from version 8.5.0) are
        ''' stored in the software folder under Setups/SCHEME as VERSION_BUILD.exe/.msi; else the one
        ''' setup asked for is given back in outputBuffer, named after the check EXE name.
        ''' </summary>
        Public Shared Sub BuildPhoneSfx(ByRef err As String, ByRef outputBuffer As Byte(), ByRef outputFileName As String, ByRef buildMSI As Boolean,
                                        ByVal aprBuffer As Byte(), ByVal softwareFolderPath As String, ByVal template As Structures.SoftwareTemplateFileInfo,
                                        ByVal schemeGUID As String, ByVal brandName As String, ByVal isBranded As Boolean, ByVal checkExeName As String,
                                        ByVal archiveName As String, ByVal allParams As String, ByVal type As OutputSotwareType, ByVal signSoftware As Boolean)
            buildMSI = template.SoftwareVersionInt >= 8005000
            If type = OutputSotwareType.Single_MSI AndAlso Not buildMSI Then
                err = "Cannot create MSI pack for versions below 8.5.0"
                Exit Sub
            End If
            Using ms As New MemoryStream
                Using zip As New ZipArchive(ms, ZipArchiveMode.Create, True)
                    zip.CreateEntryFromFile(template.FilePath, Path.GetFileName(template.FilePath))
                    Using s As Stream = zip.CreateEntry(If(archiveName > "", archiveName, "scheme") & ".apr").Open()
                        s.Write(aprBuffer, 0, aprBuffer.Length)
                    End Using
                End Using
                outputBuffer = ms.ToArray
            End Using
            If type = OutputSotwareType.Unknown Then
                Dim folder As String = Path.Combine(softwareFolderPath, "Setups", schemeGUID)
                Directory.CreateDirectory(folder)
                Dim name As String = String.Format("{0}_{1}", template.Version, template.Build)
                File.WriteAllBytes(Path.Combine(folder, name & ".exe"), outputBuffer)
                If buildMSI Then File.WriteAllBytes(Path.Combine(folder, name & ".msi"), outputBuffer)
            Else
                outputFileName = If(checkExeName > "", checkExeName, "setup") & If(type = OutputSotwareType.Single_MSI, ".msi", ".exe")
            End If
        End Sub

    End Class

End Namespace

Namespace HelpersAutoprov

    Partial Public Class Software

        ''' <summary>Packs the APR into Enterprise/NAME.zip in the software folder.</summary>
        Public Shared Function GenerateNinjaEnterpriseZip(ByRef err As String, ByVal name As String, ByVal aprBuffer As Byte()) As Boolean
            Try
                Dim folder As String = Path.Combine(Config.SoftwareFolder, "Enterprise")
                Directory.CreateDirectory(folder)
                Using fs As New FileStream(Path.Combine(folder, name & ".zip"), FileMode.Create), zip As New ZipArchive(fs, ZipArchiveMode.Create)
                    Using s As Stream = zip.CreateEntry(name & ".apr").Open()
                        s.Write(aprBuffer, 0, aprBuffer.Length)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                err = ex.Message
                Return False
            End Try
        End Function

    End Class

End Namespace
