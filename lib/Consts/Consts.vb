Namespace Consts

    ''' <summary>The addresses of the editor's images, icons and style sheets, relative to its pages.</summary>
    Public Class URLs

        ''' <summary>
        ''' Every image address is built on FolderPath, which climbs two folders, so it resolves
        ''' correctly only from a page exactly two levels below the folder that holds _images. A
        ''' page at another depth gets broken images.
        ''' </summary>
        Public Class Images
            ''' <summary>
            ''' The nested constants append their file names directly to this value, so it must keep
            ''' its trailing "/". Being a Const, any change also moves every icon below at compile
            ''' time.
            ''' </summary>
            Public Const FolderPath As String = "../../_images/"

            ''' <summary>
            ''' The class names x12, x16, x32 and x48 match the ico12_, ico16_, ico32_ and ico48_
            ''' prefixes of the files they point to. A new icon belongs in the class whose prefix
            ''' its file carries.
            ''' </summary>
            Public Class Icons
                Public Class x12
                    Public Const calendar As String = FolderPath & "ico12_calendar.png"
                End Class

                Public Class x16
                    Public Const accounts As String = FolderPath & "ico16_accounts.png"
                    Public Const brandX As String = FolderPath & "ico16_brandX.png"
                    Public Const brand_ As String = FolderPath & "ico16_brand_.png"
                    Public Const compile As String = FolderPath & "ico16_compile.png"
                    Public Const contacts As String = FolderPath & "ico16_contacts.png"
                    Public Const delete As String = FolderPath & "ico16_delete.png"
                    Public Const download As String = FolderPath & "ico16_download.png"
                    Public Const duplicate As String = FolderPath & "ico16_duplicate.png"
                    Public Const edit As String = FolderPath & "ico16_edit.png"
                    Public Const filter As String = FolderPath & "ico16_filter.png"
                    Public Const filter_ As String = FolderPath & "ico16_filter_.png"
                    Public Const folder As String = FolderPath & "ico16_folder.png"
                    Public Const logs As String = FolderPath & "ico16_logs.png"
                    Public Const params As String = FolderPath & "ico16_params.png"
                    Public Const paramsEditor As String = FolderPath & "ico16_paramsEditor.png"
                    Public Const restore As String = FolderPath & "ico16_restore.png"
                    Public Const sendMessage As String = FolderPath & "ico16_sendMessage.png"
                    Public Const setup As String = FolderPath & "ico16_setup.png"
                    Public Const stats As String = FolderPath & "ico16_stats.png"
                    ''' <summary>{0}: true or false.</summary>
                    Public Const true_false As String = FolderPath & "ico16_{0}.png"
                    ''' <summary>
                    ''' Unlike true_false above, this and the other x16 members are complete
                    ''' addresses with no format placeholder to fill.
                    ''' </summary>
                    Public Const unregister As String = FolderPath & "ico16_unregister.png"
                End Class

                Public Class x32
                    Public Const duplicate As String = FolderPath & "ico32_duplicate.png"
                    Public Const exe As String = FolderPath & "ico32_exe.png"
                    Public Const export As String = FolderPath & "ico32_export.png"
                    Public Const msi As String = FolderPath & "ico32_msi.png"
                    Public Const software As String = FolderPath & "ico32_software.png"
                End Class

                Public Class x48
                    Public Const dbToServer As String = FolderPath & "ico48_dbToServer.png"
                    Public Const export As String = FolderPath & "ico48_export.png"
                    Public Const import As String = FolderPath & "ico48_import.png"
                    Public Const pdf As String = FolderPath & "ico48_pdf.png"
                    Public Const save As String = FolderPath & "ico48_save.png"
                    Public Const serverToDb As String = FolderPath & "ico48_serverToDb.png"
                End Class
            End Class
        End Class

        ''' <summary>
        ''' Unlike the image addresses, these begin with "~/", the ASP.NET application-root form. A
        ''' browser cannot follow it, so it must first be resolved on the server, and it does not
        ''' depend on the page's folder depth.
        ''' </summary>
        Public Class CSS
            Public Const jQRangeSliders As String = "~/js/jQRangeSliders/iThing.css"
            Public Const kendoCommon As String = "~/skins/kendo/kendo.common.min.css"
            Public Const kendoSilver As String = "~/skins/kendo/kendo.silver.min.css"
        End Class

    End Class

    ''' <summary>
    ''' Because SESSION_TIMEOUT_MINUTES is a Const, its 30 is copied into each assembly that uses it
    ''' at compile time. A change here therefore takes effect elsewhere only once those callers are
    ''' rebuilt.
    ''' </summary>
    Public Class ConfigManager
        Public Const SESSION_TIMEOUT_MINUTES As Integer = 30
    End Class

End Namespace
