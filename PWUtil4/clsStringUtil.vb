''' <summary>String helpers of the program.</summary>
Public Class clsStringUtil

    ''' <summary>
    ''' Returns the text of source up to the first delimiter and removes it, with the delimiter,
    ''' from source. Without a delimiter the whole rest is returned and source becomes "". An
    ''' empty source gives [default].
    ''' </summary>
    Public Shared Function NextString(ByRef source As String, ByVal delimiter As String, Optional ByVal [default] As String = "", Optional ByVal ignorecase As Boolean = False) As String
        If source Is Nothing OrElse source = "" Then
            source = ""
            Return [default]
        End If
        Dim pos As Integer = -1
        If delimiter <> "" Then
            pos = source.IndexOf(delimiter, If(ignorecase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal))
        End If
        Dim result As String
        If pos < 0 Then
            result = source
            source = ""
        Else
            result = source.Substring(0, pos)
            source = source.Substring(pos + delimiter.Length)
        End If
        Return result
    End Function

    ''' <summary>Replaces every placeholder (e.g. "$(NAME)") in source by value.</summary>
    Public Shared Function ResolveString(ByVal source As String, ByVal placeholder As String, ByVal value As String) As String
        If source Is Nothing Then Return ""
        Return source.Replace(placeholder, If(value, ""))
    End Function

    ''' <summary>Escapes text for HTML/XML.</summary>
    Public Shared Function AnsiToHtml(ByVal text As String) As String
        If text Is Nothing Then Return ""
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    ''' <summary>Fills the %s marks of format in order with the "|"-separated values of args.</summary>
    Public Shared Function FillString(ByVal format As String, ByVal args As String) As String
        If format Is Nothing Then Return ""
        Dim rest As String = If(args, "")
        Dim result As New System.Text.StringBuilder
        Dim pos As Integer = 0
        Do
            Dim mark As Integer = format.IndexOf("%s", pos, StringComparison.Ordinal)
            If mark < 0 Then Exit Do
            result.Append(format, pos, mark - pos)
            result.Append(NextString(rest, "|"))
            pos = mark + 2
        Loop
        result.Append(format.Substring(pos))
        Return result.ToString()
    End Function

    ''' <summary>Turns the literal marks \n into line breaks.</summary>
    Public Shared Function FormatString(ByVal text As String) As String
        If text Is Nothing Then Return ""
        Return text.Replace("\n", vbNewLine)
    End Function
End Class
