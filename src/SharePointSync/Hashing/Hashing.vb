Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports App.Embedded

Namespace Hashing

    ''' <summary>
    ''' Text encodings used in request URLs, CAML fragments, XPath literals and cache file names.
    ''' </summary>
    Public Module TextEncoding

        Private ReadOnly _bareAmpersand As New Regex("&(?!(amp|lt|gt|quot|apos|#[0-9]+|#x[0-9a-fA-F]+);)")

        ''' <summary>
        ''' Escapes the XML markup characters of a value. Entities already in the text are kept, so
        ''' a value that was HTML-encoded before is not escaped twice.
        ''' </summary>
        Public Function Encode(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return String.Empty
            Return _bareAmpersand.Replace(text, "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")
        End Function

        ''' <summary>The lower-case hex MD5 of the UTF-8 text.</summary>
        Public Function ComputeHash(ByVal text As String) As String
            Using md5 As MD5 = MD5.Create()
                Dim hash As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(text))
                Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
            End Using
        End Function

        ''' <summary>A file name as the quoted system literal of an external DTD entity, read beside the DTD.</summary>
        Public Function QuoteSystemLiteral(ByVal fileName As String) As String
            Return """" & Uri.EscapeUriString(fileName) & """"
        End Function

    End Module

    ''' <summary>
    ''' Maps a column name to the key its values are stored under, and splits multi-value text.
    ''' </summary>
    Public NotInheritable Class KeyHasher

        Private Sub New()
        End Sub

        ''' <summary>The column name with its _xHHHH_ escapes decoded, as the record tables key it.</summary>
        Public Shared Function HashKey(ByVal name As String) As String
            Return Xml.XmlConvert.DecodeName(name)
        End Function

        ''' <summary>The parts of a multi-value text between its delimiters, without empty parts.</summary>
        Public Shared Function SplitValues(ByVal value As String) As String()
            If value Is Nothing Then Return New String() {}
            Return value.Split(New String() {StringTable.DecodedTextShortI()}, StringSplitOptions.RemoveEmptyEntries)
        End Function

    End Class

End Namespace
