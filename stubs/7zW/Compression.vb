' Stand-in for the maker's 7zW.dll, which the program loads by reflection: LZMA files through
' SharpCompress. A file holds the five property bytes, the original size (8 bytes) and the
' compressed data.
Imports System.IO
Imports SharpCompress.Compressors.LZMA

Namespace _7zW
    Public Class Compression
        Public Shared Sub LZMA_CompressFile(ByVal Source As String, ByVal Destination As String)
            Using Input As FileStream = File.OpenRead(Source), Output As FileStream = File.Create(Destination)
                Using Encoder As New LzmaStream(New LzmaEncoderProperties(), False, Output)
                    Output.Write(Encoder.Properties, 0, Encoder.Properties.Length)
                    Output.Write(BitConverter.GetBytes(Input.Length), 0, 8)
                    Input.CopyTo(Encoder)
                End Using
            End Using
        End Sub

        Public Shared Sub LZMA_DecompressFile(ByVal Source As String, ByVal Destination As String)
            Using Input As FileStream = File.OpenRead(Source), Output As FileStream = File.Create(Destination)
                Dim Properties(4), Size(7) As Byte
                Input.Read(Properties, 0, 5)
                Input.Read(Size, 0, 8)
                Using Decoder As New LzmaStream(Properties, Input, Input.Length - 13, BitConverter.ToInt64(Size, 0))
                    Decoder.CopyTo(Output)
                End Using
            End Using
        End Sub
    End Class
End Namespace
