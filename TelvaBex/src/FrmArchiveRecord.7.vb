' Builds and serves the record window's review area and several of its commands.
' InitializeReviewPanel assembles a hidden panel with a notes grid, an activity grid, a note input
' box and a row of note buttons, then places it in the preview layout. RevisionChoice and
' ResolveRevision work as a pair: the first picks a revision id for an entry and the second turns
' that id into a file path on disk plus a recipe string. The rest of the file launches audio
' recording, decides whether phone upload can be shown, opens the phone upload dialog, sends
' dropped data to ImportDataAsync, and closes the form once pending changes are saved.
Imports System.Collections.Concurrent
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports ZaldaTor

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Creates every review control and adds them to the form, so it must run before any code reads
    ''' ReviewPanel, the grids, NoteInput or the note buttons. The panel starts with Visible set to
    ''' False, so nothing shows until other code makes it visible.
    ''' </summary>
    Private Sub InitializeReviewPanel()
        ' Each icon is read from the form's resources as SVG text, encoded as UTF-8 into a
        ' MemoryStream, and loaded with SvgImage.FromStream.
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmArchiveRecord))
        Me.ReviewPanel = New PanelControl With {
            .Name = "ReviewPanel",
            .Dock = DockStyle.Fill,
            .Height = 260,
            .Visible = False,
            .RightToLeft = RightToLeft.Yes
        }

        Me.ReviewTitle = New LabelControl With {
            .Text = "ملاحظات السجل",
            .Dock = DockStyle.Top,
            .Padding = New Padding(6)
        }
        ' With auto-size turned off, the fixed 30-pixel height holds no matter how long the title
        ' text is.
        Me.ReviewTitle.AutoSizeMode = LabelAutoSizeMode.None
        Me.ReviewTitle.Height = 30
        Me.ReviewTitle.Appearance.TextOptions.HAlignment = HorzAlignment.Far

        Me.ReviewTabs = New DevExpress.XtraTab.XtraTabControl With {
            .Dock = DockStyle.Fill
        }

        Me.NotesTab = New DevExpress.XtraTab.XtraTabPage With {
            .Name = "NotesTab",
            .Text = "الملاحظات"
        }
        Me.EventsTab = New DevExpress.XtraTab.XtraTabPage With {
            .Name = "EventsTab",
            .Text = "سجل النشاط"
        }

        Me.NotesTab.ImageOptions.SvgImage = SvgImage.FromStream(
            New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("NotesSvg"))))
        Me.NotesTab.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.EventsTab.ImageOptions.SvgImage = SvgImage.FromStream(
            New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("VersionsSvg"))))
        Me.EventsTab.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)

        ' Tab order follows the array order, so Notes comes first and is also the page selected at
        ' start.
        Me.ReviewTabs.TabPages.AddRange({Me.NotesTab, Me.EventsTab})
        Me.ReviewTabs.SelectedTabPage = Me.NotesTab

        Me.NotesGrid = New DevExpress.XtraGrid.GridControl With {
            .Dock = DockStyle.Fill
        }
        ' The view is built with the grid as its owner, set as MainView and added to
        ' ViewCollection, so the grid draws through it.
        Me.NotesView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.NotesGrid)
        Me.NotesGrid.MainView = Me.NotesView
        Me.NotesGrid.ViewCollection.Add(Me.NotesView)
        ' Both grids are read-only displays; RowAutoHeight lets a row grow taller to show
        ' multi-line text.
        Me.NotesView.OptionsBehavior.Editable = False
        Me.NotesView.OptionsView.ShowGroupPanel = False
        Me.NotesView.OptionsView.RowAutoHeight = True
        Me.NotesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.NotesView.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        Me.NotesView.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        Me.NotesView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.NotesView.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        Me.NotesView.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        Me.NotesView.Appearance.Row.Options.UseTextOptions = True

        ' The memo editor is registered in the grid's repository so the Body column can use it;
        ' together with RowAutoHeight, long notes wrap across several lines instead of being cut
        ' off.
        Me.ReviewMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.NotesGrid.RepositoryItems.Add(Me.ReviewMemo)
        ' Columns bind by FieldName, so the data source must supply UserName, Body, CreatedAt,
        ' ReplyCaption and Operation. VisibleIndex sets the order from 0 to 4, and the widths add
        ' up to 850 pixels.
        Me.NotesView.Columns.AddRange({
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "UserName",
                .Caption = "المستخدم",
                .Visible = True,
                .VisibleIndex = 0,
                .Width = 120
            },
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "Body",
                .Caption = "الملاحظة / سبب الإخفاء",
                .Visible = True,
                .VisibleIndex = 1,
                .Width = 420,
                .ColumnEdit = Me.ReviewMemo
            },
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "CreatedAt",
                .Caption = "الوقت",
                .Visible = True,
                .VisibleIndex = 2,
                .Width = 130
            },
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "ReplyCaption",
                .Caption = "الرد",
                .Visible = True,
                .VisibleIndex = 3,
                .Width = 100
            },
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "Operation",
                .Caption = "الإجراء",
                .Visible = True,
                .VisibleIndex = 4,
                .Width = 80
            }
        })
        ' Runs after the columns are added, so it sees all five.
        SilaGridAlignment.CenterAllColumns(Me.NotesView)

        ' Uses the same view setup as the notes grid but has no memo editor, so Description is
        ' shown in the default cell editor.
        Me.EventsGrid = New DevExpress.XtraGrid.GridControl With {
            .Dock = DockStyle.Fill
        }
        Me.EventsView = New DevExpress.XtraGrid.Views.Grid.GridView(Me.EventsGrid)
        Me.EventsGrid.MainView = Me.EventsView
        Me.EventsGrid.ViewCollection.Add(Me.EventsView)
        Me.EventsView.OptionsBehavior.Editable = False
        Me.EventsView.OptionsView.ShowGroupPanel = False
        Me.EventsView.OptionsView.RowAutoHeight = True
        Me.EventsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.EventsView.Appearance.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
        Me.EventsView.Appearance.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
        Me.EventsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.EventsView.Appearance.Row.TextOptions.HAlignment = HorzAlignment.Center
        Me.EventsView.Appearance.Row.TextOptions.VAlignment = VertAlignment.Center
        Me.EventsView.Appearance.Row.Options.UseTextOptions = True
        ' Four columns bound to UserName, EventType, Description and CreatedAt, 700 pixels wide in
        ' total.
        Me.EventsView.Columns.AddRange({
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "UserName",
                .Caption = "المستخدم",
                .Visible = True,
                .VisibleIndex = 0,
                .Width = 110
            },
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "EventType",
                .Caption = "الإجراء",
                .Visible = True,
                .VisibleIndex = 1,
                .Width = 130
            },
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "Description",
                .Caption = "الوصف",
                .Visible = True,
                .VisibleIndex = 2,
                .Width = 330
            },
            New DevExpress.XtraGrid.Columns.GridColumn With {
                .FieldName = "CreatedAt",
                .Caption = "الوقت",
                .Visible = True,
                .VisibleIndex = 3,
                .Width = 130
            }
        })
        SilaGridAlignment.CenterAllColumns(Me.EventsView)

        Me.NoteInput = New DevExpress.XtraEditors.MemoEdit() With {
            .Name = "NoteInput",
            .Dock = DockStyle.Bottom,
            .Height = 58
        }
        Me.NoteInput.Properties.NullValuePrompt = "اكتب ملاحظة… Ctrl+Enter للحفظ"
        ' AutoSize with WrapContents moves buttons to a new row when the panel is narrow, and
        ' RightToLeft makes the flow start at the right edge.
        Me.ReviewCommands = New System.Windows.Forms.FlowLayoutPanel() With {
            .Name = "ReviewCommands",
            .Dock = DockStyle.Bottom,
            .AutoSize = True,
            .WrapContents = True,
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes
        }
        ' Each button gets a fixed size so its caption and 16-pixel icon fit.
        Me.NoteSave = New SimpleButton With {
            .Text = "إضافة ملاحظة"
        }
        Me.NoteSave.Size = New System.Drawing.Size(160, 34)
        Me.NoteReply = New SimpleButton With {
            .Text = "رد"
        }
        Me.NoteReply.Size = New System.Drawing.Size(75, 34)
        Me.NoteCorrect = New SimpleButton With {
            .Text = "تصحيح"
        }
        Me.NoteCorrect.Size = New System.Drawing.Size(90, 34)
        Me.NoteHide = New SimpleButton With {
            .Text = "إخفاء بسبب"
        }
        Me.NoteHide.Size = New System.Drawing.Size(110, 34)
        Me.NoteHistory = New SimpleButton With {
            .Text = "التاريخ"
        }
        Me.NoteHistory.Size = New System.Drawing.Size(90, 34)
        Me.NoteSave.ImageOptions.SvgImage = SvgImage.FromStream(
            New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SaveScanSvg"))))
        Me.NoteReply.ImageOptions.SvgImage = SvgImage.FromStream(
            New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("NotesSvg"))))
        Me.NoteCorrect.ImageOptions.SvgImage = SvgImage.FromStream(
            New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("EditSvg"))))
        Me.NoteHide.ImageOptions.SvgImage = SvgImage.FromStream(
            New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("DeleteSvg"))))
        Me.NoteHistory.ImageOptions.SvgImage = SvgImage.FromStream(
            New MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("VersionsSvg"))))
        Me.NoteSave.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        ' Of the five button icons, only the Save icon uses full colorization.
        Me.NoteSave.ImageOptions.SvgImageColorizationMode = SvgImageColorizationMode.Full
        Me.NoteReply.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.NoteCorrect.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.NoteHide.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.NoteHistory.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.ReviewCommands.Controls.AddRange({
            Me.NoteSave,
            Me.NoteReply,
            Me.NoteCorrect,
            Me.NoteHide,
            Me.NoteHistory
        })

        ' WinForms docks controls from the highest child index down. ReviewCommands, added last,
        ' takes the bottom edge first, NoteInput sits above it, and NotesGrid, added first, fills
        ' the space that is left. The same rule places ReviewTitle on top, with ReviewTabs filling
        ' the rest.
        Me.NotesTab.Controls.Add(Me.NotesGrid)
        Me.NotesTab.Controls.Add(Me.NoteInput)
        Me.NotesTab.Controls.Add(Me.ReviewCommands)
        Me.EventsTab.Controls.Add(Me.EventsGrid)
        Me.ReviewPanel.Controls.Add(Me.ReviewTabs)
        Me.ReviewPanel.Controls.Add(Me.ReviewTitle)
        ' This Controls.Add overload takes a column and a row, so the panel goes into column 0,
        ' row 1 of PreviewColumn.
        Me.PreviewColumn.Controls.Add(Me.ReviewPanel, 0, 1)
    End Sub

    ''' <summary>
    ''' A revision remembered in selectedRevisions under the entry's IDNumber always wins. Otherwise
    ''' the first row's RevisionID is used, and an empty table gives Guid.Empty. For example, with
    ''' nothing remembered and rows R1 then R2, the result is R1.
    ''' </summary>
    Private Function RevisionChoice(entry As SilaArchiveEntry, rows As DataTable) As Guid
        Dim selected As Guid
        If Me.selectedRevisions.TryGetValue(entry.IDNumber, selected) Then Return selected
        Return If(rows.Rows.Count = 0, Guid.Empty, CType(rows.Rows(0)("RevisionID"), Guid))
    End Function

    ''' <summary>
    ''' Returns a path to a file holding the chosen content. Guid.Empty means the original file,
    ''' taken from MaterializeOriginal, with recipe left as "". Any other id must match a row's
    ''' RevisionID, because First throws InvalidOperationException when no row matches. That row's
    ''' FileName names a new staging path, and reviewStore writes the revision there and returns the
    ''' recipe.
    ''' </summary>
    Private Function ResolveRevision(
                                    entry As SilaArchiveEntry,
                                    revision As Guid,
                                    rows As DataTable,
                                    ByRef recipe As String) As String
        ' Cleared first so the original-file path always hands back an empty recipe and never a
        ' stale value.
        recipe = ""
        If revision = Guid.Empty Then Return Me.MaterializeOriginal(entry)

        Dim row = rows.AsEnumerable().First(
            Function(item) CType(item("RevisionID"), Guid) = revision)
        Dim path = Me.staging.NewPath(CType(row("FileName"), String))
        recipe = Me.reviewStore.MaterializeRevision(entry.IDNumber, revision, path)
        Return path
    End Function

    ''' <summary>
    ''' Allows only one audio window: if one is open, it is brought to the front and no new session
    ''' starts. Otherwise the context is ensured, a store and file reference are chosen, and a
    ''' session is opened with a RecordingSaved handler attached. Any exception is shown instead of
    ''' being raised.
    ''' </summary>
    Private Sub RecordAudioClicked(sender As Object, e As EventArgs) _
        Handles BtnRecordAudio.Click
        Try
            If FrmArchiveAudio.Current IsNot Nothing Then
                FrmArchiveAudio.Current.Activate()
                Return
            End If

            EnsureContext(True)
            ' The two-argument If uses centerStore when it is set and only otherwise creates a new
            ' store. The reference below falls back the same way, with ServiceID set to Guid.Empty
            ' when there is no scoped service.
            Dim store = If(Me.centerStore, SilaArchiveCenterRuntime.CreateStore())
            Dim reference = If(Me.centerReference,
                New VelratoArchiveFileRef With {
                    .Storage = CType(Me.archiveStore.StorageKind, SilaArchiveStorageKind),
                    .DocumentID = Me.TempDocumentID,
                    .DocumentType = Me.TempDocumentType,
                    .SourceKey = Me.ArchiveSourceKey,
                    .ServiceID = If(Me.scopedService Is Nothing, Guid.Empty, Me.scopedService.MedicalServiceID)
                })
            Dim session = SilaArchiveAudioLauncher.Open(
                store, reference, VelratoArchiveGroups.Normalize(Me.currentFilter),
                Me.HeaderLabel.Text, Me, Me.scopedService)
            AddHandler session.RecordingSaved, AddressOf RecordAudioSaved
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The button is visible only when every condition holds. With a center store, the center
    ''' rights must also include the Add flag. Enabled also needs write, so for example write =
    ''' False leaves a visible button that is disabled.
    ''' </summary>
    Private Sub ApplyPhoneUploadAvailability(write As Boolean)
        BtnPhoneUpload.Visible = Me.phoneUploadAvailable _
            AndAlso HasSavedRecordContext() AndAlso Not Me.IsDocumentDon AndAlso
            Not Me.serviceArchiveEnabled AndAlso
            Me.archiveStore.StorageKind <> 1 AndAlso
            (Me.centerStore Is Nothing OrElse (Me.centerRights And SilaArchiveFolderRights.Add) <> 0)
        BtnPhoneUpload.Enabled = BtnPhoneUpload.Visible AndAlso write
    End Sub

    ''' <summary>
    ''' The dialog is modal. The file list is refreshed only when at least one file was received,
    ''' and Using disposes the dialog after that refresh.
    ''' </summary>
    Private Sub PhoneUploadClicked(sender As Object, e As EventArgs) _
        Handles BtnPhoneUpload.Click
        Try
            EnsureContext(True)
            Using dialog As New FrmArchivePhoneUpload(
                Me.TempDocumentType, Me.TempDocumentID, Me.ArchiveSourceKey, Me.TempLblTitel)
                dialog.ShowDialog(Me)
                If dialog.ReceivedCount > 0 Then
                    RefreshClicked(Nothing, EventArgs.Empty)
                End If
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A plain field holder with no logic: its Guid fields start as Guid.Empty and its strings as
    ''' Nothing until they are set.
    ''' </summary>
    Private Class ArchiveNoteDraft
        Public Body As String
        Public Request As Guid
        Public Identity As Guid
        Public Reply As Guid
        Public Operation As String
        Public Sequence As Long
    End Class

    ''' <summary>
    ''' Each instance gets its own new Request Guid when it is created, while Parent starts as
    ''' Guid.Empty.
    ''' </summary>
    Private Class PendingArchiveRevision
        Public Entry As SilaArchiveEntry
        Public Request As Guid = Guid.NewGuid()
        Public Parent As Guid
        Public Path As String
        Public Name As String
        Public Recipe As String
        Public Description As String
    End Class

    ''' <summary>
    ''' Declared without Handles, so it runs only for controls it has been attached to with
    ''' AddHandler.
    ''' </summary>
    Private Async Sub ArchiveDragDrop(sender As Object, e As DragEventArgs)
        ' Drops that carry the "VelratoArchiveSelection" format are not imported here. Every other
        ' drop is passed on with no second argument.
        If Not e.Data.GetDataPresent("VelratoArchiveSelection") Then
            Await ImportDataAsync(e.Data, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Only a Copy effect leads to an import; a drop with any other effect, including None, is
    ''' ignored.
    ''' </summary>
    Private Async Sub GridDragDrop(sender As Object, e As DragEventArgs) _
        Handles FilesGrid.DragDrop
        If e.Effect = DragDropEffects.Copy Then
            Await ImportDataAsync(e.Data, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The form closes only when SavePendingAsync returns True and the form was not disposed during
    ''' the await. allowClose is set before Close is queued, so it is already True when Close runs.
    ''' BeginInvoke posts Close to the message loop, so it runs after the current call finishes
    ''' rather than inside it.
    ''' </summary>
    Private Async Sub SaveAndClose()
        If Await SavePendingAsync() AndAlso Not Me.IsDisposed Then
            Me.allowClose = True
            Me.BeginInvoke(New Action(AddressOf Me.Close))
        End If
    End Sub
End Class
