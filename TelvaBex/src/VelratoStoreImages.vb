' Manages up to ten images per item in a side table, and keeps the first image copied into the
' item row's single image column. Add and Change follow the same steps inside one transaction:
' check the permission, lock the item row, reconcile the item column into the side table, apply
' the edit, mirror the first image back, audit, and commit. ReconcileLegacy runs before each edit
' so that changes made directly to the item column are pulled in first. Mirror runs afterwards so
' the column reflects the new first image.
Imports System.Data.SqlClient, System.Drawing.Imaging, System.Security.Cryptography
Public NotInheritable Class VelratoStoreImages
    Private ReadOnly repository As VelratoStoreRepository
    Public Sub New(repository As VelratoStoreRepository)
        Me.repository = repository
    End Sub

    ''' <summary>
    ''' ReconcileLegacy compares this SHA-256 digest with the stored ContentHash to tell whether the
    ''' item column has changed.
    ''' </summary>
    Public Shared Function Hash(bytes() As Byte) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(bytes)
        End Using
    End Function

    Public Shared Function Mime(bytes() As Byte) As String
        ' Null, empty, and oversized input is rejected before any decoding, so large payloads
        ' never reach the image decoder.
        If bytes Is Nothing OrElse bytes.Length = 0 OrElse bytes.Length > 5 * 1024 * 1024 Then
            Throw New InvalidOperationException("الحد الأقصى للصورة 5 ميجابايت")
        End If

        Using stream As New IO.MemoryStream(bytes)
            ' Passing True for validateImageData makes the decoder check the data fully. The
            ' stream must stay open while the Image is in use.
            Using picture As Image = Image.FromStream(stream, False, True)
                ' CLng keeps the product from overflowing Integer. For example, 8000x6000 gives
                ' 48,000,000 pixels and fails, even though both sides are under 12000.
                If CLng(picture.Width) * CLng(picture.Height) > 40000000 OrElse picture.Width > 12000 OrElse picture.Height > 12000 Then
                    Throw New InvalidOperationException("أبعاد الصورة كبيرة جدًا")
                End If

                If picture.RawFormat.Guid = ImageFormat.Jpeg.Guid Then
                    Return "image/jpeg"
                End If

                If picture.RawFormat.Guid = ImageFormat.Png.Guid Then
                    Return "image/png"
                End If
            End Using
        End Using

        ' Any other decodable format reaches this line after both Using blocks have disposed their
        ' objects.
        Throw New InvalidOperationException("يسمح بصور JPEG وPNG فقط")
    End Function

    ''' <summary>
    ''' Returns metadata and the byte length but not the blobs, in the same order that Mirror uses
    ''' to pick the first image.
    ''' </summary>
    Public Function List(item As Long) As DataTable
        Return repository.Read(
            "SELECT ImageID,SortOrder,Published,AltText,MimeType,DATALENGTH(Bytes) ByteLength " &
            "FROM velrato_store.Image WHERE ItemID=@i ORDER BY SortOrder,ImageID",
            "@i", item)
    End Function

    ''' <summary>
    ''' UPDLOCK,HOLDLOCK keeps the item row locked until commit or rollback, so transactions on the
    ''' same item run one after another. A count other than 1 means the item has not been saved.
    ''' </summary>
    Private Shared Sub LockItem(c As SqlConnection, tx As SqlTransaction, item As Long)
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i", "@i", item)) <> 1 Then
            Throw New InvalidOperationException("احفظ الصنف أولًا")
        End If
    End Sub

    Public Sub Add(item As Long, bytes() As Byte, alt As String)
        ' Validation runs before a connection is opened, so a bad upload costs no database work.
        Dim mimeType As String = Mime(bytes)
        Using c As SqlConnection = repository.Open()
            Using tx As SqlTransaction = c.BeginTransaction()
                repository.Demand(c, tx, "ChStoreImages")
                LockItem(c, tx, item)
                ReconcileLegacy(c, tx, item)

                ' The count runs after reconciliation, so an image pulled in from the item column
                ' counts toward the cap.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM velrato_store.Image WHERE ItemID=@i", "@i", item)) >= 10 Then
                    Throw New InvalidOperationException("الحد الأقصى 10 صور")
                End If

                ' The new image takes the current maximum SortOrder plus 1. With no rows, the
                ' aggregate still returns one row with a NULL MAX, so the first image gets 1.
                VelratoStoreRepository.Exec(c, tx,
                    "INSERT velrato_store.Image(ItemID,SortOrder,Bytes,MimeType,ContentHash,AltText,UpdatedBy) " &
                    "SELECT @i,ISNULL(MAX(SortOrder),0)+1,@b,@m,@h,@a,@u FROM velrato_store.Image WHERE ItemID=@i",
                    "@i", item, "@b", bytes, "@m", mimeType, "@h", Hash(bytes), "@a", alt, "@u", repository.Actor)

                Mirror(c, tx, item)
                repository.Audit(c, tx, "image_add", item.ToString())
                tx.Commit()
            End Using
        End Using
    End Sub

    Public Sub Change(item As Long, id As Guid, action As String, Optional alt As String = "")
        Using c As SqlConnection = repository.Open()
            Using tx As SqlTransaction = c.BeginTransaction()
                repository.Demand(c, tx, "ChStoreImages")
                LockItem(c, tx, item)
                ReconcileLegacy(c, tx, item)

                ' The query uses the same ordering as List and Mirror, so index matches the
                ' displayed position.
                Dim images As DataTable = VelratoStoreRepository.Table(c, tx,
                    "SELECT ImageID,SortOrder FROM velrato_store.Image WHERE ItemID=@i ORDER BY SortOrder,ImageID",
                    "@i", item)
                Dim index As Integer = images.AsEnumerable().ToList().FindIndex(
                    Function(r) CType(r("ImageID"), Guid) = id)

                ' An id that is absent or belongs to another item means the caller's list is
                ' stale.
                If index < 0 Then
                    Throw New InvalidOperationException("الصورة تغيرت؛ أعد تحميل القائمة")
                End If

                Select Case action
                    Case "delete"
                        VelratoStoreRepository.Exec(c, tx,
                            "DELETE velrato_store.Image WHERE ImageID=@id AND ItemID=@i",
                            "@id", id, "@i", item)

                    Case "publish"
                        ' 1-Published flips between 0 and 1, so two calls restore the original
                        ' state.
                        VelratoStoreRepository.Exec(c, tx,
                            "UPDATE velrato_store.Image SET Published=1-Published,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE ImageID=@id",
                            "@u", repository.Actor, "@id", id)

                    Case "alt"
                        If alt.Length > 300 Then
                            Throw New InvalidOperationException("الوصف طويل")
                        End If

                        VelratoStoreRepository.Exec(c, tx,
                            "UPDATE velrato_store.Image SET AltText=@a,UpdatedBy=@u,UpdatedAt=SYSUTCDATETIME() WHERE ImageID=@id",
                            "@a", alt, "@u", repository.Actor, "@id", id)

                    Case "up", "down"
                        ' For example, "up" on index 0 gives -1, so nothing moves, but Mirror and
                        ' Audit still run.
                        Dim neighbor As Integer = index + If(action = "up", -1, 1)

                        If neighbor < 0 OrElse neighbor >= images.Rows.Count Then
                            Exit Select
                        End If

                        ' After the two ids are swapped, every row is renumbered 0..n-1. This also
                        ' closes gaps left by deletes and by the numbering from Add.
                        Dim ids As List(Of Guid) = images.AsEnumerable().Select(Function(r) CType(r("ImageID"), Guid)).ToList()
                        ids(index) = ids(neighbor)
                        ids(neighbor) = id

                        For i As Integer = 0 To ids.Count - 1
                            VelratoStoreRepository.Exec(c, tx,
                                "UPDATE velrato_store.Image SET SortOrder=@n WHERE ImageID=@id",
                                "@n", i, "@id", ids(i))
                        Next

                    Case Else
                        ' Leaving without Commit lets the Using blocks dispose the transaction,
                        ' which rolls back all earlier steps.
                        Throw New ArgumentException()
                End Select

                Mirror(c, tx, item)
                repository.Audit(c, tx, "image_" & action, id.ToString())
                tx.Commit()
            End Using
        End Using
    End Sub

    Public Shared Sub Mirror(c As SqlConnection, tx As SqlTransaction, item As Long)
        ' When no images remain, the subquery yields NULL and clears the item column.
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE dbo.TblItem SET ItemImage=(SELECT TOP(1) Bytes FROM velrato_store.Image WHERE ItemID=@i ORDER BY SortOrder,ImageID) WHERE ItemID=@i",
            "@i", item)
    End Sub

    Public Shared Sub ReconcileLegacy(c As SqlConnection, tx As SqlTransaction, item As Long)
        ' Nothing means the item row is missing. DBNull means the row exists but has no image.
        Dim legacy As Object = VelratoStoreRepository.Scalar(c, tx,
            "SELECT CONVERT(varbinary(max),ItemImage) FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i",
            "@i", item)

        If legacy Is Nothing Then Exit Sub

        Dim images As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) ImageID,ContentHash FROM velrato_store.Image WHERE ItemID=@i ORDER BY SortOrder,ImageID",
            "@i", item)

        ' The item column was cleared outside this class, so the first side-table image is deleted
        ' to match. Mirror then promotes the next image, if there is one.
        If IsDBNull(legacy) Then
            If images.Rows.Count > 0 Then
                VelratoStoreRepository.Exec(c, tx, "DELETE velrato_store.Image WHERE ImageID=@id", "@id", images.Rows(0)("ImageID"))
                Mirror(c, tx, item)
            End If

            Exit Sub
        End If

        Dim bytes() As Byte = CType(legacy, Byte())
        Dim contentHash() As Byte = Hash(bytes)

        ' Matching hashes mean the column already equals the first image, so nothing is written.
        If images.Rows.Count > 0 AndAlso contentHash.SequenceEqual(CType(images.Rows(0)("ContentHash"), Byte())) Then Exit Sub

        Dim detected As String = "application/octet-stream"
        Dim canonical As Boolean = False

        ' Bytes that cannot be decoded or are not allowed are still kept, but labelled as
        ' octet-stream and left unpublished.
        Try
            detected = Mime(bytes)
            canonical = True
        Catch ex As ArgumentException
        Catch ex As InvalidOperationException
        Catch ex As OutOfMemoryException
        End Try

        ' SortOrder 0 places this image ahead of rows from Add, which start at 1, so it stays
        ' first.
        If images.Rows.Count = 0 Then
            VelratoStoreRepository.Exec(c, tx,
                "INSERT velrato_store.Image(ItemID,SortOrder,Bytes,ContentHash,MimeType,Published,UpdatedBy) VALUES(@i,0,@b,@h,@m,@p,0)",
                "@i", item, "@b", bytes, "@h", contentHash, "@m", detected, "@p", canonical)
        Else
            ' The first image's content is replaced in place. A non-canonical image is forced to
            ' unpublished, while a canonical one keeps its current flag.
            VelratoStoreRepository.Exec(c, tx,
                "UPDATE velrato_store.Image SET Bytes=@b,ContentHash=@h,MimeType=@m,Published=CASE WHEN @p=0 THEN 0 ELSE Published END,UpdatedAt=SYSUTCDATETIME() WHERE ImageID=@id",
                "@b", bytes, "@h", contentHash, "@m", detected, "@p", canonical, "@id", images.Rows(0)("ImageID"))
        End If
    End Sub
End Class
