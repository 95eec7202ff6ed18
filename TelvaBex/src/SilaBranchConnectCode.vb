' Packs a branch server's connection details into one pasteable text code and back again, and can
' save or read that code as a file. Encode joins the six fields with line feeds, encrypts them
' with AES, appends a shortened HMAC tag and renders the bytes as prefixed URL-safe Base64.
' TryDecode reverses these steps in order, checking the tag before decrypting. The file helpers
' and the probe connection string all go through these two methods or the same connection object.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SilaBranchConnection
    Public Property Server As String = String.Empty
    Public Property RegistryDatabase As String = String.Empty
    Public Property LoginName As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property BranchName As String = String.Empty
    Public Property CompanyName As String = String.Empty
End Class

''' <summary>
''' Single paste-able connection code.
''' </summary>
Public NotInheritable Class SilaBranchConnectCode
    Public Const Prefix As String = "SILA-BR1-"
    Public Const FileExtension As String = ".silabranch"
    Private Const KeyText As String = "<connect-code-key-text>"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Hashing the key text with SHA-256 yields 32 bytes, so AES runs with a 256-bit key; the same
    ''' bytes also key the HMAC, so Encode and TryDecode must both call this.
    ''' </summary>
    Private Shared Function Key() As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(KeyText))
        End Using
    End Function

    Public Shared Function Encode(connection As SilaBranchConnection) As String
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        Dim fields As String() = {
            connection.Server,
            connection.RegistryDatabase,
            connection.LoginName,
            connection.Password,
            connection.BranchName,
            connection.CompanyName
        }
        ' Fields are later split on line feeds, so a line feed inside a value would shift every
        ' later field on decode. Null fields count as empty here and in the join.
        If fields.Any(Function(f) (If(f, String.Empty)).IndexOf(ChrW(10)) >= 0) Then Throw New ArgumentException(NameOf(connection))

        Dim payload = Encoding.UTF8.GetBytes(String.Join(vbLf, fields.Select(Function(f) If(f, String.Empty))))
        Dim keyBytes As Byte() = Key()
        Using cipher As Aes = Aes.Create()
            cipher.Key = keyBytes
            ' A fresh IV is drawn on each call, so encoding the same connection twice gives
            ' different codes.
            cipher.GenerateIV()
            Dim encrypted As Byte()
            Using encryptor As ICryptoTransform = cipher.CreateEncryptor()
                encrypted = encryptor.TransformFinalBlock(payload, 0, payload.Length)
            End Using
            ' Layout is a 16-byte IV, then the ciphertext, then a 6-byte tag; e.g. a 20-byte
            ' payload pads to 32 bytes, giving 54 bytes and 72 Base64 characters.
            Dim body As Byte() = cipher.IV.Concat(encrypted).ToArray()
            Dim tag As Byte()
            Using hmac As New HMACSHA256(keyBytes)
                tag = hmac.ComputeHash(body).Take(6).ToArray()
            End Using
            ' Padding is dropped and '+' and '/' are swapped for '-' and '_'; TryDecode undoes
            ' both.
            Return Prefix & Convert.ToBase64String(body.Concat(tag).ToArray()).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        End Using
    End Function

    Public Shared Function TryDecode(text As String, ByRef connection As SilaBranchConnection, ByRef message As String) As Boolean
        connection = Nothing
        message = "الرمز غير مكتمل أو فيه خطأ. انسخه كاملًا من خادم الفرع أو افتح ملف الربط."

        Try
            ' Removing all whitespace accepts codes that were wrapped when pasted, as well as the
            ' trailing line break that SaveFile writes.
            Dim compact = New String((If(text, String.Empty)).Where(Function(ch) Not Char.IsWhiteSpace(ch)).ToArray())
            If Not compact.StartsWith(Prefix, StringComparison.OrdinalIgnoreCase) Then Return False
            Dim encoded = compact.Substring(Prefix.Length).Replace("-"c, "+"c).Replace("_"c, "/"c)
            ' Restores the dropped padding: a length of 10 gives (4 - 2) Mod 4 = 2 '=' characters,
            ' and a length of 8 gives none.
            encoded += New String("="c, (4 - (encoded.Length Mod 4)) Mod 4)
            Dim raw = Convert.FromBase64String(encoded)
            ' The minimum is 16 IV bytes, one 16-byte cipher block and the 6-byte tag.
            If raw.Length < 38 Then Return False

            Dim body As Byte() = raw.Take(raw.Length - 6).ToArray()
            Dim keyBytes As Byte() = Key()
            Dim plain As Byte()
            Dim fields As String()
            Using hmac As New HMACSHA256(keyBytes)
                If Not hmac.ComputeHash(body).Take(6).SequenceEqual(raw.Skip(raw.Length - 6)) Then Return False
            End Using

            Using cipher As Aes = Aes.Create()
                cipher.Key = keyBytes
                cipher.IV = body.Take(16).ToArray()
                Using decryptor As ICryptoTransform = cipher.CreateDecryptor()
                    plain = decryptor.TransformFinalBlock(body, 16, body.Length - 16)
                End Using
            End Using

            fields = Encoding.UTF8.GetString(plain).Split(ChrW(10))
            ' Server and login must be non-blank, while the other fields may be empty.
            If fields.Length <> 6 OrElse fields(0).Trim() = String.Empty OrElse fields(2).Trim() = String.Empty Then
                Return False
            End If

            connection = New SilaBranchConnection() With {
                .Server = fields(0),
                .RegistryDatabase = fields(1),
                .LoginName = fields(2),
                .Password = fields(3),
                .BranchName = fields(4),
                .CompanyName = fields(5)
            }
            message = ""
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub SaveFile(filePath As String, connection As SilaBranchConnection)
        ' UTF8Encoding(False) writes no byte-order mark.
        File.WriteAllText(filePath, Encode(connection) & vbCrLf, New UTF8Encoding(False))
    End Sub

    Public Shared Function TryReadFile(filePath As String, ByRef connection As SilaBranchConnection, ByRef message As String) As Boolean
        connection = Nothing
        Try
            Dim fi As New FileInfo(filePath)
            ' Files over 16384 bytes are rejected before they are read.
            If Not fi.Exists OrElse fi.Length > 16384 Then
                message = "هذا ليس ملف ربط خادم الفرع."
                Return False
            End If

            ' On this path TryDecode sets the message itself.
            Return TryDecode(File.ReadAllText(filePath, Encoding.UTF8), connection, message)
        Catch ex As Exception
            message = "تعذرت قراءة ملف الربط."
            Return False
        End Try
    End Function

    Public Shared Function BuildProbeConnectionString(connection As SilaBranchConnection) As String
        ' Builds a connection to master with SQL login credentials and a 10-second timeout;
        ' pooling is off so each probe opens its own connection.
        Dim builder As New Data.SqlClient.SqlConnectionStringBuilder With {
            .DataSource = connection.Server,
            .InitialCatalog = "master",
            .IntegratedSecurity = False,
            .UserID = connection.LoginName,
            .Password = connection.Password,
            .ConnectTimeout = 10,
            .Pooling = False
        }
        Return builder.ConnectionString
    End Function
End Class
