' Exposes the embedded bootstrap resource stream and the set of RSA public keys (in .NET XML key
' form) that the program accepts, keyed by key id. OpenStream reads from this assembly's manifest
' resources by a fixed name. GetPublicKeys builds a case-insensitive id-to-XML map from two
' constant id/key pairs and skips any pair where either part is blank. HasProductionKey uses the
' same completeness check, so it is true exactly when GetPublicKeys would return at least one
' entry.
Imports System.IO

Public NotInheritable Class SilaReligiousEmbeddedBootstrap
    Public Const ResourceName As String = "TelvaBex.Religious.bootstrap.silarp"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' GetManifestResourceStream returns Nothing when the assembly has no resource under
    ''' ResourceName, so callers must check for Nothing. The caller owns the returned stream and
    ''' must dispose it.
    ''' </summary>
    Public Shared Function OpenStream() As Stream
        Return GetType(SilaReligiousEmbeddedBootstrap).Assembly.GetManifestResourceStream(ResourceName)
    End Function
End Class

Public NotInheritable Class SilaReligiousTrustedKeys
    Private Const ProductionPrimaryKeyId As String =
        "sila-religious-2026-primary"
    Private Const ProductionPrimaryPublicKeyXml As String =
        "<RSAKeyValue><Modulus>s8y25Q1949LCSj9XdHtYRni8f/+yRt+FCtn9QBQ5pXd7zhGzJDhm3vTKmXs+tEEM48m22BZvWwngqG1cVrlD0U1Pw5Apd3h7T7P0NY90wuVXqlhxx9RZpLPVH0BVxMAVCwRwgIFZA8B7f3e9vmL2z4kvtaO6XpPeevMqy1HLvqKzprLJ9rLZSNjK6ubzOYN/lQzoxwHKEvWWwMghtaOqtVrwN8KLOX1f2V9m4sujveJ5tbnqIgWjRdTM4DDxWCam7n9ZkhvMtfHmGoWlH4c1szETaTtR2yMejhBSzK7pZqflOF/jAfZQga/HuNIeFfrDRdBW4WvD1GNkZxL07B4GxS3rt4tIbLjqJ08FWhjRUkWB9l+DAyNgLaCmBFDRjxRHqr8lMpT979mZJG1VcBeEydslGb+w5C9fAwvO5lPILrz7Eq9bfX4C3eP1sM6vMWR4zZS5LTAAn82w/M7BwYPG9W6GAAKphOsrulVuPOAlsjEPSEs1WcOAvzE15HLnUPy5</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    Private Const ProductionNextKeyId As String = ""
    Private Const ProductionNextPublicKeyXml As String = ""

    Private Sub New()
    End Sub

    Public Shared Function GetPublicKeys() As IDictionary(Of String, String)
        ' A new dictionary is built on each call, so a caller can change it without affecting
        ' other callers. Ids are compared ordinally and ignoring case, so a second pair whose id
        ' differs only in case overwrites the first.
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        AddTrustedKey(result, ProductionPrimaryKeyId, ProductionPrimaryPublicKeyXml)
        AddTrustedKey(result, ProductionNextKeyId, ProductionNextPublicKeyXml)

        Return result
    End Function

    Public Shared ReadOnly Property HasProductionKey() As Boolean
        Get
            Return HasCompleteKey(ProductionPrimaryKeyId, ProductionPrimaryPublicKeyXml) _
                OrElse HasCompleteKey(ProductionNextKeyId, ProductionNextPublicKeyXml)
        End Get
    End Property

    ''' <summary>
    ''' A pair is added only when both parts are non-blank. Both parts are trimmed before storing,
    ''' so stray whitespace in the constants never ends up in lookup keys or key XML.
    ''' </summary>
    Private Shared Sub AddTrustedKey(target As IDictionary(Of String, String), keyId As String, publicKeyXml As String)
        If HasCompleteKey(keyId, publicKeyXml) Then
            target(keyId.Trim()) = publicKeyXml.Trim()
        End If
    End Sub

    Private Shared Function HasCompleteKey(keyId As String, publicKeyXml As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(keyId) AndAlso
               Not String.IsNullOrWhiteSpace(publicKeyXml)
    End Function
End Class
