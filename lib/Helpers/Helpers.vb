Imports System.IO

Namespace Helpers

    Public Class RadWindow

        ''' <summary>
        ''' Registers the page's function showMessageEditor(isGroup, eventType, schemeGUID, accountGUID,
        ''' groupGUID, description), which opens the message editor of a scheme in a window.
        ''' </summary>
        Public Shared Sub RegisterShowMessageEditor(ByVal refreshOnClose As Boolean)
            HelpersObnorelPublic.Scripts.RegisterClientScriptBlock(
                "function showMessageEditor(isGroup, eventType, sid, aid, gid, desc){" &
                "radWin_Open('../../editor/messages/messageEditor.aspx?sid=' + sid + '&aid=' + aid + '&gid=' + gid + '&type=' + eventType + '&group=' + isGroup" &
                If(refreshOnClose, " + '&refresh=1'", "") & ", desc, null, null, null);}", "showMessageEditor")
        End Sub

    End Class

    ''' <summary>
    ''' The last setup built for a scheme: the files of the folder Setups/SCHEME in the software folder,
    ''' named VERSION_BUILD.exe (or .msi).
    ''' </summary>
    Public Class BrandSetups

        Public Shared Property NoVersionInfoText As String = ""
        ''' <summary>{0} the version, {1} the build, {2} the date.</summary>
        Public Shared Property VersionInfoFormat As String = "{0}/{1}"
        Public Shared Property BuildInfo As String = ""
        Public Shared Property BuildDate As Date

        ''' <summary>The scheme and the setup's extension as the data of the GenerateSoftware service (URL-safe Base64).</summary>
        Public Shared Function getCodedScheme(ByVal schemeGUID As String, ByVal fileExtension As String) As String
            Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(schemeGUID & fileExtension)).Replace("+", "-").Replace("/", "_").TrimEnd("="c)
        End Function

        ''' <summary>Sets BuildInfo and BuildDate from the newest setup of the scheme (withTime: the date with its time).</summary>
        Public Shared Sub getBuildVersionNumber(ByVal softwareFolderPath As String, ByVal schemeGUID As String, ByVal withTime As Boolean)
            BuildInfo = NoVersionInfoText
            BuildDate = Date.MinValue
            Dim folder As String = Path.Combine(HttpRuntime.AppDomainAppPath, softwareFolderPath, "Setups", schemeGUID)
            If Not Directory.Exists(folder) Then Exit Sub
            Dim newest As FileInfo = New DirectoryInfo(folder).GetFiles().OrderByDescending(Function(f) f.LastWriteTime).FirstOrDefault
            If newest Is Nothing Then Exit Sub
            Dim parts() As String = Path.GetFileNameWithoutExtension(newest.Name).Split("_"c)
            BuildDate = newest.LastWriteTime
            BuildInfo = String.Format(VersionInfoFormat, parts(0), If(parts.Length > 1, parts(1), ""), HelpersObnorelPublic.Common.FormatDate(BuildDate, withTime))
        End Sub

    End Class

End Namespace
