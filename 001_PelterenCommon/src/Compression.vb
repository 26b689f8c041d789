Imports System.IO
Imports System.IO.Compression
Imports System.Text

''' <summary>
''' Reversible encoding of a string that is safe inside a URL path: GZip, then Base64 with
''' "-" and "_" in place of "+" and "/" and no padding.
''' </summary>
Public Class Compression

    Public Shared Function Compress(text As String) As String
        Dim bytes = Encoding.UTF8.GetBytes(text)
        Using output As New MemoryStream()
            Using gzip As New GZipStream(output, CompressionMode.Compress)
                gzip.Write(bytes, 0, bytes.Length)
            End Using
            Return Convert.ToBase64String(output.ToArray()).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        End Using
    End Function

    Public Shared Function Decompress(text As String) As String
        Dim base64 = text.Replace("-"c, "+"c).Replace("_"c, "/"c)
        base64 = base64.PadRight(base64.Length + (4 - base64.Length Mod 4) Mod 4, "="c)
        Using input As New MemoryStream(Convert.FromBase64String(base64))
            Using gzip As New GZipStream(input, CompressionMode.Decompress)
                Using reader As New StreamReader(gzip, Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Using
    End Function

End Class
