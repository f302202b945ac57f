' Reads and writes the fixed-size binary header at the start of a customization package, and
' checks it against a stored hash. CreateHeader lays out two 308-byte and two 64-byte zero-padded
' UTF-8 strings, an 8-byte date and a 1-byte flag (753 bytes), followed by a 20-byte SHA1 of those
' bytes. ExtractHeader parses the same fields from offset 0. CheckHeaderSum then rereads the raw
' header bytes, accepts either a SHA1 or an MD5 sum, and leaves the stream at the content that
' follows.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Config.UpdateSystem.Controllers.BackendControllers

    Public Class CustomizationHeaderHelper

        ''' <summary>
        ''' The fields take 308 + 308 + 8 + 64 + 64 = 752 bytes; the newer layout adds the one-byte
        ''' flag written by PushBool.
        ''' </summary>
        Private Const OldHeaderSize As Integer = 752
        Private Const NewHeaderSize As Integer = 752 + 1
        Private Const SHA1_HashSize As Integer = 20
        Private Const MD5_HashSize As Integer = 16

        ''' <summary>
        ''' Returns Nothing instead of throwing on any read, parse or checksum failure, so callers
        ''' only need a null check.
        ''' </summary>
        Friend Shared Function ExtractHeader(stream As FileStream) As Customization
            Try
                ' Parse header
                Dim header As New Customization()

                stream.Position = 0
                header.Name = ExtractString(Encoding.UTF8, stream, 308)
                header.User = ExtractString(Encoding.UTF8, stream, 308)
                header.ExportDate = ExtractDate(stream)
                ' New Version throws on text that is not a version string; the Catch turns that
                ' into Nothing.
                header.LorviLinVersion = New Version(ExtractString(Encoding.UTF8, stream, 64))
                header.ClientCode = ExtractString(Encoding.UTF8, stream, 64)

                ' The flag byte at offset 752 is not read here; a property of the parsed header
                ' decides whether 752 or 753 bytes are hashed.
                Dim newHeaderVersion As Boolean = header.HeaderContainsFullOrPartialInformation
                Return CheckHeaderSum(stream, header, newHeaderVersion)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Always writes the newer 753-byte layout with a SHA1 sum, starting at offset 0 and
        ''' overwriting what is there.
        ''' </summary>
        Public Shared Sub CreateHeader(header As Customization, stream As FileStream)
            stream.Position = 0

            ' Start with known length
            Dim mem As New MemoryStream(NewHeaderSize)

            ' Write header
            PushString(Encoding.UTF8, mem, 308, header.Name)
            PushString(Encoding.UTF8, mem, 308, header.User)
            PushDate(mem, header.ExportDate)
            PushString(Encoding.UTF8, mem, 64, header.LorviLinVersion.ToString())
            PushString(Encoding.UTF8, mem, 64, header.ClientCode)
            PushBool(mem, 1, header.ContainsCustomizationParts)

            ' Write to stream
            mem.Position = 0
            ' CopyTo leaves the memory stream at its end, so it is rewound before hashing to cover
            ' all 753 bytes.
            mem.CopyTo(stream)

            ' Compute and write SHA1 sum
            mem.Position = 0
            stream.Write(New SHA1CryptoServiceProvider().ComputeHash(mem), 0, SHA1_HashSize)

            ' 753 header bytes plus 20 hash bytes gives 773, the offset where package content is
            ' written next.
            stream.Position = 773
        End Sub

        ''' <summary>
        ''' SHA1 is tried first, and on a match the stream stays at size + 20 (773 for the new
        ''' layout). Otherwise the first 16 of the 20 stored bytes are compared with an MD5 sum. On
        ''' that match the stream moves to size + 16, e.g. 752 + 16 = 768 for the old layout.
        ''' </summary>
        Private Shared Function CheckHeaderSum(stream As FileStream,
                                               header As Customization,
                                               newHeaderVersion As Boolean) As Customization
            Dim size = If(newHeaderVersion, NewHeaderSize, OldHeaderSize)

            'Extract whole header bytes
            Dim headerBytes = New Byte(size - 1) {}
            stream.Position = 0
            stream.Read(headerBytes, 0, size)

            'Read stored SHA1 sum
            Dim sha1Sum = New Byte(SHA1_HashSize - 1) {}
            stream.Read(sha1Sum, 0, SHA1_HashSize)

            Dim md5Sum = New Byte(MD5_HashSize - 1) {}
            Array.Copy(sha1Sum, md5Sum, MD5_HashSize)

            If sha1Sum.SequenceEqual(New SHA1CryptoServiceProvider().ComputeHash(headerBytes)) Then
                Return header
            End If

            'Compute MD5 sum
            If md5Sum.SequenceEqual(New MD5CryptoServiceProvider().ComputeHash(headerBytes)) Then
                ' Header valid
                ' Position next read to enclosed content start
                stream.Position = size + MD5_HashSize
                Return header
            End If
            Return Nothing
        End Function

        Private Shared Function ExtractString(encoding As Encoding, stream As Stream, size As Integer) As String
            ' "0 To size" gives size + 1 bytes but only size are read, so a trailing zero always
            ' remains and is trimmed along with the padding.
            Dim b = New Byte(0 To size) {}
            stream.Read(b, 0, size)
            Dim result = encoding.GetString(b).Trim(Convert.ToChar(0))
            Return result
        End Function

        Private Shared Function ExtractDate(stream As Stream) As DateTime
            Dim b = New Byte(0 To 8) {}
            ' ToInt64 uses only the first 8 bytes, which hold the DateTime.ToBinary value written
            ' by PushDate in UTC.
            stream.Read(b, 0, 8)
            Dim result = DateTime.FromBinary(BitConverter.ToInt64(b, 0))
            Return result
        End Function

        Private Shared Sub PushString(encoding As Encoding, stream As Stream, size As Integer, value As String)
            Dim b = New Byte(0 To size) {}
            Dim str = encoding.GetBytes(value)
            ' Values longer than size bytes are cut at size bytes; shorter ones leave the rest
            ' zero, which ExtractString trims.
            Dim slice = Math.Min(size, str.Length)
            Buffer.BlockCopy(str, 0, b, 0, slice)
            stream.Write(b, 0, size)
        End Sub

        Private Shared Sub PushDate(stream As Stream, value As DateTime)
            stream.Write(BitConverter.GetBytes(value.ToUniversalTime().ToBinary()), 0, 8)
        End Sub

        Private Shared Sub PushBool(stream As Stream, size As Integer, value As Boolean)
            ' BitConverter yields a single byte for a Boolean, so size must be 1.
            stream.Write(BitConverter.GetBytes(value), 0, size)
        End Sub

    End Class

End Namespace
