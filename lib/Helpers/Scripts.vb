Namespace Helpers

    Public Class Scripts

        Public Enum InputFilterType
            Number
            Numbers
            [Date]
        End Enum

        ''' <summary>
        ''' Lets the text box take only the characters of the type: a decimal number, digits, or a
        ''' date (digits and separators).
        ''' </summary>
        Public Shared Sub RegisterInputFilterAJAX(ByVal clientID As String, ByVal type As InputFilterType)
            Dim allowed As String = If(type = InputFilterType.Numbers, "[0-9]", If(type = InputFilterType.Number, "[0-9.,-]", "[0-9./-]"))
            HelpersObnorelPublic.Scripts.RegStartupScript(String.Format("$(function(){{$('#{0}').keypress(function(e){{if(e.which>31&&!/{1}/.test(String.fromCharCode(e.which)))e.preventDefault();}});}});", clientID, allowed), "filter_" & clientID)
        End Sub

    End Class

End Namespace
