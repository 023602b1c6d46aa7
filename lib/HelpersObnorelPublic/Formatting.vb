Imports System.Globalization
Imports System.IO

Namespace HelpersObnorelPublic

    ''' <summary>The languages of the texts and formats, by name and by code.</summary>
    Public Enum LanguageCodes
        English = 0
        German = 1
        en_US = 0
        de_DE = 1
    End Enum

    Public Class Formatting

        Private Shared Function Culture(ByVal language As LanguageCodes) As CultureInfo
            Return CultureInfo.GetCultureInfo(If(language = LanguageCodes.German, "de-DE", "en-US"))
        End Function

        ''' <summary>A date in the language's short form, with the time (and its seconds) where asked; fourDigitYear: yyyy.</summary>
        Public Shared Function FormatDate(ByVal value As Date, ByVal language As LanguageCodes, ByVal withTime As Boolean, ByVal withSeconds As Boolean,
                                          ByVal weekDay As Boolean, ByVal fourDigitYear As Boolean) As String
            Dim c As CultureInfo = Culture(language)
            Dim f As String = c.DateTimeFormat.ShortDatePattern
            If Not fourDigitYear Then f = f.Replace("yyyy", "yy")
            If weekDay Then f = "ddd " & f
            If withTime Then f &= If(withSeconds, " HH:mm:ss", " HH:mm")
            Return value.ToString(f, c)
        End Function

        ''' <summary>A number with the decimals given, in the invariant form.</summary>
        Public Shared Function FormatDouble(ByVal value As Double, ByVal decimals As Integer) As String
            Return value.ToString("F" & decimals, CultureInfo.InvariantCulture)
        End Function

    End Class

    Public Class Controls

        ''' <summary>Whether the check box is checked.</summary>
        Public Shared Function GetCheckBoxValue(ByVal checkBox As Web.UI.WebControls.CheckBox) As Boolean
            Return checkBox.Checked
        End Function

    End Class

    Public Class InOut

        ''' <summary>The text of the file; "" where it can't be read, the reason in errorInfo.</summary>
        Public Shared Function ReadTextData(ByVal path As String, ByRef errorInfo As String) As String
            Try
                Return File.ReadAllText(path)
            Catch ex As Exception
                errorInfo = ex.Message
                Return ""
            End Try
        End Function

        ''' <summary>The first length bytes of the stream.</summary>
        Public Shared Function StreamToByteArray(ByVal stream As Stream, ByVal length As Integer) As Byte()
            Dim data(length - 1) As Byte
            Dim read As Integer = 0
            Do While read < length
                Dim n As Integer = stream.Read(data, read, length - read)
                If n = 0 Then Exit Do
                read += n
            Loop
            Return data
        End Function

    End Class

End Namespace
