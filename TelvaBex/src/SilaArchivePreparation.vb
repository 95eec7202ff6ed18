''' <summary>
''' Asks the archive store to index a saved entry's content in the background, then starts the index
''' runtime on that store. Failures are recorded on the entry as PreparationError instead of being
''' thrown.
''' </summary>
Friend Module SilaArchivePreparation
    Friend Async Function QueueAsync(entry As SilaArchiveEntry, store As VelratoArchiveCenterStore, storage As SilaArchiveStorageKind,
                                     Optional revision As Guid = Nothing) As Task
        ' Audio files, entries not asking for preparation and entries without a saved ID are
        ' skipped, and their error text is left unchanged.
        If VelratoArchiveAudioPlayer.Supports(entry.FileName) OrElse Not entry.PrepareContent OrElse entry.IDNumber <= 0 Then Return
        Try
            Dim archive = If(store, SilaArchiveCenterRuntime.CreateStore())
            Await Task.Run(CType(Sub()
                                     archive.EnsureSchema()
                                     archive.RequestIndex({New VelratoArchiveFileRef With {.Storage = storage, .FileID = entry.IDNumber, .RevisionID = revision}}, 10)
                                 End Sub, Action))
            entry.PreparationError = ""
            SilaArchiveIndexRuntime.Start(archive)
        Catch ex As Exception
            entry.PreparationError = "الملف محفوظ؛ تعذر طلب تجهيز المحتوى: " & ex.Message
        End Try
    End Function
End Module
