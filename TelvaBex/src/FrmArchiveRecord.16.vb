Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    ' Scanner acquisition. Scanned pages are staged as pending files
    ' until they are saved.

    Private Sub EnsureTwain()

        ' Later calls return here, so the handlers are never attached twice.
        If twain IsNot Nothing Then
            Return
        End If

        ' The message hook hands window messages to the driver; the
        ' TransferImage handler receives page images as they are acquired.
        twain = New TwainDotNet.Twain(New TwainDotNet.WinFroms.WinFormsWindowMessageHook(Me))
        AddHandler twain.TransferImage, Sub(sender, args)
                                            If args.Image IsNot Nothing Then
                                                Try
                                                    StageImage(args.Image)
                                                Catch x As Exception
                                                    ShowError(x)
                                                Finally
                                                    ' The image is disposed even when staging fails, so
                                                    ' nothing StageImage keeps may depend on it
                                                    ' afterwards.
                                                    args.Image.Dispose()
                                                End Try
                                            End If
                                        End Sub
        AddHandler twain.ScanningComplete, Async Sub(sender, args)

                                               ' Cleared first so availability reflects the
                                               ' finished scan even when nothing is pending.
                                               scanning = False
                                               ApplyAvailability()

                                               ' Pending pages are prepared and saved, then the archive is reloaded.
                                               If entries.Any(Function(x) x.IDNumber = 0) Then
                                                   ChooseBatchPreparation()
                                                   ' The form may close while saving, so reload only
                                                   ' after a successful save and while neither the form
                                                   ' nor the archive is disposed.
                                                   If Await SavePendingAsync() AndAlso Not IsDisposed AndAlso Not disposedArchive Then
                                                       Await RefreshArchiveAsync()
                                                   End If
                                               End If

                                           End Sub
    End Sub

End Class
