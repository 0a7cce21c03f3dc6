' Turns RTF markup into plain text using a temporary RichTextBox, detects RTF by its opening tag,
' and flattens line breaks.
Namespace Converter

    Public Class RTF

        Public Shared Overloads Function ToText(ByVal input As String) As String

            Dim resp As String = String.Empty
            Try
                Using richedit As New RichTextBox
                    richedit.Rtf = input
                    resp = richedit.Text
                End Using
            Catch ex As Exception
                ' If parsing fails, such as for input that is not valid RTF, the original string
                ' is returned unchanged.
                resp = input
            End Try

            Return resp
        End Function

        Public Shared Overloads Function IsRTF(ByVal input As String) As Boolean
            Return input.ToLower.StartsWith("{\rtf")
        End Function

        Public Shared Overloads Function ReplaceLineFeed(ByVal input As String) As String
            Return ReplaceLineFeed(input, " ")
        End Function

        Public Shared Overloads Function ReplaceLineFeed(ByVal input As String, ByVal LFChar As String) As String
            ' Line feeds become the separator and carriage returns are dropped, so "a" CRLF "b"
            ' yields "a b" with the default separator.
            Return input.Replace(vbLf, LFChar).Replace(vbCr, "")
        End Function

    End Class

End Namespace
