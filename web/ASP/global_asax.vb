Namespace ASP

    ''' <summary>The application class of Global.asax, as the pages name it.</summary>
    Public Class global_asax
        Inherits Global.Global
    End Class

End Namespace
