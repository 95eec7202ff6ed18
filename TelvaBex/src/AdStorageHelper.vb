' Keeps a single cached advertisement on disk beside the application: the ad's data as JSON and
' its picture as a JPEG, both in one folder. SaveAdToLocal writes the picture and then the JSON.
' LoadAdFromLocal rebuilds the ad from the JSON and reattaches the picture from the fixed image
' path. Two delete routines clear the cache, either the whole folder or just the known files.
' Every operation except DeleteLocalAdFiles reports failures through the error-details form and
' returns an empty result instead of throwing.
Option Strict ON

Imports System.IO
Imports System.Text.Json
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Threading

Public Module AdStorageHelper
    ''' <summary>
    ''' The file names are fixed, so each save overwrites the previous ad; the cache only ever holds
    ''' one.
    ''' </summary>
    Private ReadOnly localAdFolder As String = Path.Combine(Application.StartupPath, "CachedAds")
    Private ReadOnly adJsonPath As String = Path.Combine(localAdFolder, "ad_info.json")
    Private ReadOnly adImagePath As String = Path.Combine(localAdFolder, "ad_image.jpg")

    Public Function SaveImageToLocal(imgData As Byte()) As String
        Try
            If Not Directory.Exists(localAdFolder) Then
                Directory.CreateDirectory(localAdFolder)
            End If

            ' Replaces any existing cached image; the returned path is the same constant used by
            ' LoadAdFromLocal.
            File.WriteAllBytes(adImagePath, imgData)

            Return adImagePath
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء حفظ صورة الإعلان.", ex, NameOf(AdStorageHelper) & "." & NameOf(SaveImageToLocal), Nothing, "خطأ أثناء حفظ صورة الإعلان: " & ex.Message, MessageBoxIcon.Error, "")
            Return ""

        End Try
    End Function

    Public Sub SaveAdToLocal(ad As AdInfo)
        Try
            If Not Directory.Exists(localAdFolder) Then
                Directory.CreateDirectory(localAdFolder)
            End If

            ' The picture is only handled for this type, compared case-insensitively. A null
            ' AdType throws here, which the outer Catch reports, and then no JSON is written.
            If ad.AdType.ToLower() = "image ads" Then
                Try
                    If ad.AdImage IsNot Nothing Then
                        Using ms As New MemoryStream()
                            ' Re-encodes the in-memory image as JPEG whatever its source format,
                            ' to match the .jpg path.
                            ad.AdImage.Save(ms, ImageFormat.Jpeg)
                            File.WriteAllBytes(adImagePath, ms.ToArray())
                        End Using

                        ' Polls up to 50 times at 100 ms, so it waits at most about 5 seconds for
                        ' the file to appear, then continues either way.
                        Dim watch As Integer = 0
                        While Not File.Exists(adImagePath) AndAlso watch < 50
                            Thread.Sleep(100)

                            watch += 1
                        End While

                        ad.AdImagePath = adImagePath
                    ElseIf File.Exists(ad.AdImagePath) Then
                        Using fs As New FileStream(ad.AdImagePath, FileMode.Open, FileAccess.Read), storedImage As Image = Image.FromStream(fs)
                            ' Copying into a new Bitmap lets the stream close: an image from
                            ' Image.FromStream needs its stream to stay open.
                            ad.AdImage = New Bitmap(storedImage)
                        End Using
                    End If
                Catch ex As Exception
                    ' An image failure is reported here but does not stop the JSON from being
                    ' written.
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء حفظ صورة الإعلان.", ex, NameOf(AdStorageHelper) & "." & NameOf(SaveAdToLocal), Nothing, "خطأ أثناء حفظ صورة الإعلان: " & ex.Message, MessageBoxIcon.Error, "")

                End Try
            End If

            Dim adJson = JsonSerializer.Serialize(ad)

            File.WriteAllText(adJsonPath, adJson)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء حفظ الإعلان محليًا.", ex, NameOf(AdStorageHelper) & "." & NameOf(SaveAdToLocal), Nothing, "خطأ أثناء حفظ الإعلان محليًا: " & ex.Message, MessageBoxIcon.Error, "")

        End Try
    End Sub

    Public Function LoadAdFromLocal() As AdInfo
        If Not File.Exists(adJsonPath) Then Return Nothing

        Try
            Dim adJson = File.ReadAllText(adJsonPath)

            ' The picture always comes from the fixed cache path, not from any path stored in the
            ' JSON.
            Dim ad = JsonSerializer.Deserialize(Of AdInfo)(adJson)

            If File.Exists(adImagePath) Then
                Using stream As New FileStream(adImagePath, FileMode.Open, FileAccess.Read)
                    Using tempImage As Image = Image.FromStream(stream)

                        ' The copy frees the file handle once the Using blocks end, so the cached
                        ' file can later be overwritten or deleted.
                        ad.AdImage = New Bitmap(tempImage)
                    End Using
                End Using
            End If

            Return ad
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل الإعلان من الجهاز.", ex, NameOf(AdStorageHelper) & "." & NameOf(LoadAdFromLocal), Nothing, "خطأ أثناء تحميل الإعلان من الجهاز: " & ex.Message, MessageBoxIcon.Error, "")

            Return Nothing
        End Try
    End Function

    Public Sub DeleteCachedAd()
        Try
            If Directory.Exists(localAdFolder) Then
                ' Recursive delete removes the folder and anything in it, including files this
                ' module did not create.
                Directory.Delete(localAdFolder, True)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر حذف بيانات الإعلان من الجهاز.", ex, NameOf(AdStorageHelper) & "." & NameOf(DeleteCachedAd), Nothing, "تعذر حذف بيانات الإعلان من الجهاز: " & ex.Message, MessageBoxIcon.Error, "")

        End Try
    End Sub

    Public Sub DeleteLocalAdFiles()
        Try
            If File.Exists(adJsonPath) Then
                File.Delete(adJsonPath)
            End If

            If File.Exists(adImagePath) Then
                File.Delete(adImagePath)
            End If

            ' The folder is removed only when nothing else is left in it. Errors in this routine
            ' are swallowed silently.
            If Directory.Exists(localAdFolder) AndAlso Directory.GetFiles(localAdFolder).Length = 0 Then
                Directory.Delete(localAdFolder)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Module
