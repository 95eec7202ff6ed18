' Loads item thumbnails and hands each one back to the form to be cached. A ThumbnailLoadState
' holds the form and a generation number. LoadThumbnail, whose Object argument is the item key,
' asks the form for the image and posts a ThumbnailResult to the form's UI thread with
' BeginInvoke. Apply then keeps or disposes the image, so each image is either stored or disposed.
' A separate helper checks whether a number-format snapshot belongs to the current SQL connection
' string.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Editor
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports Newtonsoft.Json

Partial Public Class FrmMakhzonMelsavel
    Partial Friend NotInheritable Class SnapshotConnectionCheck
        Public Snapshot As VelratoNumberFormat.Snapshot

        Friend Function BelongsToCurrentConnection() As Boolean
            Return Snapshot.BelongsTo(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        End Function
    End Class

    Friend NotInheritable Class ThumbnailLoadState
        ''' <summary>
        ''' Compared in Apply with the form's _itemThumbnailGeneration, and a mismatch marks the
        ''' result as stale.
        ''' </summary>
        Public Generation As Integer
        Public Owner As FrmMakhzonMelsavel

        Public Sub New()
        End Sub

        Friend Sub LoadThumbnail(state As Object)
            Dim result As New ThumbnailResult()
            result.LoadState = Me
            result.ItemKey = state
            result.Image = Owner.BuildItemThumbnail(CLng(result.ItemKey))
            ' A closing form cannot receive BeginInvoke, so the image is released here.
            If Owner.IsDisposed OrElse Owner.Disposing Then
                If result.Image IsNot Nothing Then
                    result.Image.Dispose()
                End If
            Else
                Try
                    Owner.BeginInvoke(New MethodInvoker(AddressOf result.Apply))
                Catch ex As Exception
                    If result.Image IsNot Nothing Then
                        result.Image.Dispose()
                    End If
                End Try
            End If
        End Sub
    End Class

    Friend NotInheritable Class ThumbnailResult
        Public Image As System.Drawing.Image
        Public ItemKey As Object
        Public LoadState As ThumbnailLoadState

        Public Sub New()
        End Sub

        Friend Sub Apply()
            ' Stale or orphaned results are dropped before they can touch the cache.
            If LoadState.Owner._itemThumbnailGeneration <> LoadState.Generation OrElse LoadState.Owner.IsDisposed OrElse LoadState.Owner.Disposing Then
                If Image IsNot Nothing Then
                    Image.Dispose()
                End If
            Else
                LoadState.Owner._itemThumbnailPending.Remove(CLng(ItemKey))
                ' Another load already cached this key, so the duplicate image is disposed and the
                ' cached one kept.
                If LoadState.Owner._itemThumbnailCache.ContainsKey(CLng(ItemKey)) Then
                    If Image IsNot Nothing Then
                        Image.Dispose()
                    End If
                Else
                    LoadState.Owner.TrimItemThumbnailCache()
                    ' A Nothing image is stored too, so the key still counts as cached.
                    LoadState.Owner._itemThumbnailCache(CLng(ItemKey)) = Image
                End If
                ' The flag merges many results that arrive together into a single grid refresh.
                If Image IsNot Nothing AndAlso Not LoadState.Owner._itemThumbnailRefreshQueued Then
                    LoadState.Owner._itemThumbnailRefreshQueued = True
                    LoadState.Owner.BeginInvoke(New MethodInvoker(Sub()
                                                                      LoadState.Owner._itemThumbnailRefreshQueued = False
                                                                      If Not LoadState.Owner.IsDisposed AndAlso Not LoadState.Owner.Disposing Then
                                                                          LoadState.Owner.GridView1.RefreshData()
                                                                      End If
                                                                  End Sub))
                End If
            End If
        End Sub
    End Class

End Class
