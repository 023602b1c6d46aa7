Namespace HelpersObnorelPublic

    Partial Public Class Resources

        ''' <summary>The texts that all pages share.</summary>
        Public Enum GeneralStrings
            ''' <summary>
            ''' Member names go into the resource key as they stand; btnOk is looked up as
            ''' "general_btnOk", so renaming a member changes its key.
            ''' </summary>
            btnOk
            btnCancel
        End Enum

        ''' <summary>A shared text ("general_btnOk", ...), the suffix appended.</summary>
        Public Shared Function GetGeneralString(ByVal rm As System.Resources.ResourceManager, ByVal text As GeneralStrings, ByVal suffix As String, ByVal htmlEncode As Boolean) As String
            ' A missing text gives "" from Lookup, so only the suffix comes back. The suffix is
            ' added after HTML-encoding and is never encoded itself. For example, "OK" with ":"
            ' gives "OK:".
            Return Lookup(rm, "general_" & text.ToString, htmlEncode) & suffix
        End Function

        ''' <summary>
        ''' The texts of the grids' commands ("grid_addNew", ...), where "{0}" stands for the thing the
        ''' grid lists.
        ''' </summary>
        Public Shared Sub SetGridStrings(ByVal rm As System.Resources.ResourceManager, ByVal thing As String, ByRef addNew As String, ByRef edit As String,
                                         ByRef duplicate As String, ByRef duplicateAsk As String, ByRef delete As String, ByRef deleteAsk As String,
                                         ByRef restore As String, ByRef remove As String, ByRef removeAsk As String, ByRef setActivated As String,
                                         ByRef setDeactivated As String, ByRef dataSaved As String, ByRef noRecords As String)
            ' Each key is "grid_" plus the name, and a missing text becomes "". The thing fills
            ' "{0}": "Add {0}" with "user" gives "Add user". Unlike Lookup, nothing here is
            ' HTML-encoded. A text with a stray brace makes String.Format throw.
            Dim t As Func(Of String, String) = Function(key) String.Format(If(rm.GetString("grid_" & key), ""), thing)
            addNew = t("addNew") : edit = t("edit") : duplicate = t("duplicate") : duplicateAsk = t("duplicateAsk")
            delete = t("delete") : deleteAsk = t("deleteAsk") : restore = t("restore") : remove = t("remove") : removeAsk = t("removeAsk")
            setActivated = t("setActivated") : setDeactivated = t("setDeactivated") : dataSaved = t("dataSaved") : noRecords = t("noRecords")
        End Sub

    End Class

End Namespace
