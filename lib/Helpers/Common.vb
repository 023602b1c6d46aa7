Namespace Helpers

    Public Class Common

        ''' <summary>Sets the title of the current page.</summary>
        Public Shared Sub SetPageTitle(ByVal title As String)
            HelpersObnorelPublic.Scripts.CurrentPage.Title = title
        End Sub

    End Class

End Namespace
