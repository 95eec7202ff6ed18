' Covers the Simple3Des text round trip and EvnolorLibalary's image-to-bytes round trip.
Imports PrivaFen.MainLibalary
Imports PrivaFen.TrailLibalary

Public Class EncryptionTests

    <Fact>
    Public Sub TextRoundTripsThroughTripleDes()
        ' The same key on a new instance recovers the text, so nothing depends on instance state
        ' beyond the key.
        Dim secret = New Simple3Des("key").EncryptData("14/12/2026;10:30:00 ص")
        Assert.NotEqual("14/12/2026;10:30:00 ص", secret)
        Assert.Equal("14/12/2026;10:30:00 ص", New Simple3Des("key").DecryptData(secret))
    End Sub

    <Fact>
    Public Sub AnotherKeyDoesNotRecoverTheText()
        Dim secret = New Simple3Des("key").EncryptData("14/12/2026")
        ' recovered stays Nothing if decryption throws, and the assertion below then still passes;
        ' both a throw and wrong text count as not recovered.
        Dim recovered As String = Nothing
        Try
            recovered = New Simple3Des("other").DecryptData(secret)
        Catch ex As Security.Cryptography.CryptographicException
        End Try
        Assert.NotEqual("14/12/2026", recovered)
    End Sub

    <Fact>
    Public Sub ImageRoundTripsThroughJpegBytes()
        Dim library As New EvnolorLibalary()
        Using box As New PictureBox With {.Image = New Bitmap(8, 6)}
            ' Only the size is compared, because JPEG compression can change pixel values.
            Assert.Equal(New Size(8, 6), library.DecyrptImge(library.EncyrptImge(box)).Size)
        End Using
        ' A PictureBox with no image gives Nothing rather than an empty array.
        Assert.Null(library.EncyrptImge(New PictureBox()))
    End Sub

End Class
