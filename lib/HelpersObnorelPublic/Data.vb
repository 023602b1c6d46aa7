Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography

Namespace HelpersObnorelPublic

    ''' <summary>
    ''' These are shared helpers with no instance state. The only shared field is the read-only
    ''' header that SerializeDataset writes and DeserializeDataset checks.
    ''' </summary>
    Public Class Data

        ''' <summary>The first bytes of a serialized data set.</summary>
        Private Shared ReadOnly Header As Byte() = Text.Encoding.ASCII.GetBytes("APDS")

        ''' <summary>
        ''' A data set as bytes: the header, a flag byte (1 = encrypted) and the data set's XML with its
        ''' schema, compressed and, with encrypt, AES-encrypted with the given key (the IV first).
        ''' </summary>
        Public Shared Function SerializeDataset(ByVal ds As DataSet, ByVal encrypt As Boolean, ByVal key As String) As Byte()
            ' The GZipStream must be disposed, at the end of the inner Using, before ms.ToArray.
            ' Disposing it writes the final compressed block; reading earlier would give truncated
            ' gzip data.
            Dim packed As Byte()
            Using ms As New MemoryStream
                Using gz As New GZipStream(ms, CompressionMode.Compress)
                    ds.WriteXml(gz, XmlWriteMode.WriteSchema)
                End Using
                packed = ms.ToArray
            End Using
            Using out As New MemoryStream
                ' The layout is 4 header bytes, then 1 flag byte, then either the 16-byte IV
                ' followed by the ciphertext or the plain gzip bytes. DeserializeDataset reads the
                ' same offsets.
                out.Write(Header, 0, Header.Length)
                out.WriteByte(CByte(If(encrypt, 1, 0)))
                If encrypt Then
                    Using aes As Aes = NewAes(key)
                        aes.GenerateIV()
                        out.Write(aes.IV, 0, aes.IV.Length)
                        ' FlushFinalBlock writes the last padded block into out before out.ToArray
                        ' is taken. Without it the ciphertext would be cut short.
                        Using cs As New CryptoStream(out, aes.CreateEncryptor, CryptoStreamMode.Write)
                            cs.Write(packed, 0, packed.Length)
                            cs.FlushFinalBlock()
                            Return out.ToArray
                        End Using
                    End Using
                End If
                ' This is reached only without encryption, because the encrypted branch has
                ' already returned.
                out.Write(packed, 0, packed.Length)
                Return out.ToArray
            End Using
        End Function

        ''' <summary>The rows as objects of the type: each column fills the field or property of its name.</summary>
        Public Shared Function DataTableToList(Of T As New)(ByVal dt As DataTable) As List(Of T)
            Dim list As New List(Of T)
            For Each r As DataRow In dt.Rows
                Dim item As New T
                For Each c As DataColumn In dt.Columns
                    ' DBNull becomes Nothing. Columns match public members by exact name, and
                    ' columns with no such member are skipped. Values go through
                    ' Convert.ChangeType, so an Int64 5 fills an Integer member as 5; a value that
                    ' can't be converted throws.
                    Dim v As Object = If(IsDBNull(r(c)), Nothing, r(c))
                    Dim f As Reflection.FieldInfo = GetType(T).GetField(c.ColumnName)
                    If f IsNot Nothing Then f.SetValue(item, If(v Is Nothing, Nothing, Convert.ChangeType(v, f.FieldType)))
                    Dim p As Reflection.PropertyInfo = GetType(T).GetProperty(c.ColumnName)
                    If p IsNot Nothing AndAlso p.CanWrite Then p.SetValue(item, If(v Is Nothing, Nothing, Convert.ChangeType(v, p.PropertyType)), Nothing)
                Next
                list.Add(item)
            Next
            Return list
        End Function

        ''' <summary>An object of the type from its XML, whose root element has that name.</summary>
        Public Shared Function XMLtoGeneric(Of T)(ByVal xml As String, ByVal rootName As String) As T
            ' The XmlRootAttribute lets the XML's root element carry rootName instead of the
            ' type's own name.
            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(T), New Xml.Serialization.XmlRootAttribute(rootName))
            Using reader As New StringReader(xml)
                Return CType(serializer.Deserialize(reader), T)
            End Using
        End Function

        ''' <summary>Reads back what SerializeDataset wrote; Nothing for bytes of another kind.</summary>
        Friend Shared Function DeserializeDataset(ByVal data As Byte(), ByVal key As String) As DataSet
            ' Input that is Nothing, too short, or missing the header gives Nothing. Any later
            ' failure, such as a wrong key or corrupt bytes, is caught below and also gives
            ' Nothing.
            If data Is Nothing OrElse data.Length <= Header.Length OrElse Not data.Take(Header.Length).SequenceEqual(Header) Then Return Nothing
            Try
                ' The body starts after the 4 header bytes and the flag byte, at offset 5.
                Dim body As Stream = New MemoryStream(data, Header.Length + 1, data.Length - Header.Length - 1)
                ' Only a flag of 1 means encrypted; any other value is read as plain gzip.
                If data(Header.Length) = 1 Then
                    Dim aes As Aes = NewAes(key)
                    Dim iv(15) As Byte
                    ' These are the 16 IV bytes that SerializeDataset wrote. The key string must
                    ' be the same one, because NewAes derives the AES key from it.
                    body.Read(iv, 0, iv.Length)
                    aes.IV = iv
                    body = New CryptoStream(body, aes.CreateDecryptor, CryptoStreamMode.Read)
                End If
                Dim ds As New DataSet
                Using gz As New GZipStream(body, CompressionMode.Decompress)
                    ds.ReadXml(gz, XmlReadMode.ReadSchema)
                End Using
                Return ds
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The AES key is the SHA-256 of the key text as UTF-8, which gives 32 bytes. The same text
        ''' always gives the same key, so the writer and the reader agree.
        ''' </summary>
        Private Shared Function NewAes(ByVal key As String) As Aes
            Dim aes As Aes = Aes.Create
            Using sha As SHA256 = SHA256.Create
                aes.Key = sha.ComputeHash(Text.Encoding.UTF8.GetBytes(key))
            End Using
            Return aes
        End Function

    End Class

End Namespace
