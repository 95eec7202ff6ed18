' Builds a bottom-docked, right-to-left review panel and places it in ArchiveSplit.Panel1, where
' it starts hidden. The panel holds a title label over a two-tab control. The notes tab stacks a
' read-only notes grid, a memo box for typing a note, and a wrapping row of five action buttons.
' The activity tab holds a single read-only grid. Every control is stored in a form field, and the
' grid columns name the row properties that bound data must expose.
Imports System.ComponentModel
Imports DevExpress.XtraBars


Partial Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeReviewPanel()
        ' Bound to the FrmScanner type, so the SVG icons below are read from that form's resources
        ' by key. GetObject returns Nothing for an unknown key, and CType of Nothing yields
        ' Nothing, so a wrong key leaves the tab or button without an icon instead of throwing.
        Dim res As New ComponentResourceManager(GetType(FrmScanner))

        ' RightToLeft is ambient, so the Arabic captions in every child control also lay out right
        ' to left. The fixed 260-pixel height is shared by the title, the tab strip and the notes
        ' stack.
        ReviewPanel = New DevExpress.XtraEditors.PanelControl With {
            .Name = "ReviewPanel",
            .Dock = DockStyle.Bottom,
            .Height = 260,
            .Visible = False,
            .RightToLeft = RightToLeft.Yes
        }

        ReviewTitle = New DevExpress.XtraEditors.LabelControl With {
            .Text = "ملاحظات السجل",
            .Dock = DockStyle.Top,
            .Padding = New Padding(6)
        }
        ' Auto-sizing is turned off so the fixed 30-pixel height sticks; otherwise the label would
        ' shrink to fit its text.
        ReviewTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        ReviewTitle.Height = 30
        ReviewTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far

        ' Docking runs from the last-added control to the first. The tab control is added to
        ' ReviewPanel before the title, so the title takes its 30 pixels at the top first and the
        ' tabs fill what is left.
        ReviewTabs = New DevExpress.XtraTab.XtraTabControl With {.Dock = DockStyle.Fill}
        NotesTab = New DevExpress.XtraTab.XtraTabPage With {.Name = "NotesTab", .Text = "الملاحظات"}
        EventsTab = New DevExpress.XtraTab.XtraTabPage With {.Name = "EventsTab", .Text = "سجل النشاط"}
        NotesTab.ImageOptions.SvgImage = CType(res.GetObject("WorkspaceNotes.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        NotesTab.ImageOptions.SvgImageSize = New Size(18, 18)
        EventsTab.ImageOptions.SvgImage = CType(res.GetObject("WorkspaceVersions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EventsTab.ImageOptions.SvgImageSize = New Size(18, 18)
        ReviewTabs.TabPages.AddRange({NotesTab, EventsTab})

        NotesGrid = New DevExpress.XtraGrid.GridControl With {.Dock = DockStyle.Fill}
        ' The view is built against its grid, then set as MainView and registered in
        ' ViewCollection so the grid draws through it.
        NotesView = New DevExpress.XtraGrid.Views.Grid.GridView(NotesGrid)
        NotesGrid.MainView = NotesView
        NotesGrid.ViewCollection.Add(NotesView)
        ' Rows are display-only. RowAutoHeight lets a row grow to fit a wrapped multi-line Body
        ' cell.
        NotesView.OptionsBehavior.Editable = False
        NotesView.OptionsView.ShowGroupPanel = False
        NotesView.OptionsView.RowAutoHeight = True
        NotesView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NotesView.OptionsSelection.EnableAppearanceFocusedCell = False
        NotesView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NotesView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' DevExpress applies the alignment values on the lines above only while UseTextOptions is
        ' True, and the same holds for each appearance block below.
        NotesView.Appearance.HeaderPanel.Options.UseTextOptions = True
        NotesView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NotesView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        NotesView.Appearance.Row.Options.UseTextOptions = True
        NotesView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NotesView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        NotesView.Appearance.FooterPanel.Options.UseTextOptions = True
        NotesView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NotesView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        NotesView.Appearance.GroupRow.Options.UseTextOptions = True
        NotesView.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        NotesView.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        NotesView.Appearance.GroupFooter.Options.UseTextOptions = True
        ' Added to the grid's RepositoryItems so the grid owns the editor. It is used as the Body
        ' column's editor so long notes wrap inside the cell.
        Dim noteMemoEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
        Me.NotesGrid.RepositoryItems.Add(noteMemoEdit)
        ' Each FieldName must match a property of the bound rows (UserName, Body, CreatedAt,
        ' ReplyCaption, Operation). A mismatched name leaves that column blank. The widths add up
        ' to 120+420+130+100+80 = 850 pixels, with most of it given to Body.
        NotesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "UserName", .Caption = "المستخدم", .Visible = True, .VisibleIndex = 0, .Width = 120},
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "Body", .Caption = "الملاحظة / سبب الإخفاء", .Visible = True, .VisibleIndex = 1, .Width = 420, .ColumnEdit = CType(noteMemoEdit, DevExpress.XtraEditors.Repository.RepositoryItem)},
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "CreatedAt", .Caption = "الوقت", .Visible = True, .VisibleIndex = 2, .Width = 130},
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "ReplyCaption", .Caption = "الرد", .Visible = True, .VisibleIndex = 3, .Width = 100},
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "Operation", .Caption = "الإجراء", .Visible = True, .VisibleIndex = 4, .Width = 80}})
        SilaGridAlignment.CenterAllColumns(NotesView)

        ' Set up the same way as the notes grid, but with no memo editor, so Description text is
        ' not given a wrapping editor.
        EventsGrid = New DevExpress.XtraGrid.GridControl With {.Dock = DockStyle.Fill}
        EventsView = New DevExpress.XtraGrid.Views.Grid.GridView(EventsGrid)
        EventsGrid.MainView = EventsView
        EventsGrid.ViewCollection.Add(EventsView)
        EventsView.OptionsBehavior.Editable = False
        EventsView.OptionsView.ShowGroupPanel = False
        EventsView.OptionsView.RowAutoHeight = True
        EventsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EventsView.OptionsSelection.EnableAppearanceFocusedCell = False
        EventsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EventsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EventsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        EventsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EventsView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EventsView.Appearance.Row.Options.UseTextOptions = True
        EventsView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EventsView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EventsView.Appearance.FooterPanel.Options.UseTextOptions = True
        EventsView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EventsView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EventsView.Appearance.GroupRow.Options.UseTextOptions = True
        EventsView.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        EventsView.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        EventsView.Appearance.GroupFooter.Options.UseTextOptions = True
        ' The widths add up to 110+130+330+130 = 700 pixels. Both grids use CreatedAt and
        ' UserName, so rows for either grid need those properties.
        EventsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "UserName", .Caption = "المستخدم", .Visible = True, .VisibleIndex = 0, .Width = 110},
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "EventType", .Caption = "الإجراء", .Visible = True, .VisibleIndex = 1, .Width = 130},
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "Description", .Caption = "الوصف", .Visible = True, .VisibleIndex = 2, .Width = 330},
            New DevExpress.XtraGrid.Columns.GridColumn With {.FieldName = "CreatedAt", .Caption = "الوقت", .Visible = True, .VisibleIndex = 3, .Width = 130}})
        SilaGridAlignment.CenterAllColumns(EventsView)

        ' The 58-pixel memo box docks to the bottom. The prompt text shows only while the box is
        ' empty.
        NoteInput = New DevExpress.XtraEditors.MemoEdit With {.Name = "NoteInput", .Dock = DockStyle.Bottom, .Height = 58}
        NoteInput.Properties.NullValuePrompt = "اكتب ملاحظة… Ctrl+Enter للحفظ"

        ' AutoSize makes the panel's height follow its buttons. WrapContents moves buttons to a
        ' second row when the tab is narrower than their combined 160+75+90+110+90 = 525 pixels
        ' plus margins.
        Dim actions As New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom,
            .AutoSize = True,
            .WrapContents = True,
            .RightToLeft = RightToLeft.Yes
        }
        Me.NoteSave = New DevExpress.XtraEditors.SimpleButton With {.Text = "إضافة ملاحظة"}
        NoteSave.Size = New Size(160, 34)
        Me.NoteReply = New DevExpress.XtraEditors.SimpleButton With {.Text = "رد"}
        NoteReply.Size = New Size(75, 34)
        Me.NoteCorrect = New DevExpress.XtraEditors.SimpleButton With {.Text = "تصحيح"}
        NoteCorrect.Size = New Size(90, 34)
        Me.NoteHide = New DevExpress.XtraEditors.SimpleButton With {.Text = "إخفاء بسبب"}
        NoteHide.Size = New Size(110, 34)
        Me.NoteHistory = New DevExpress.XtraEditors.SimpleButton With {.Text = "التاريخ"}
        NoteHistory.Size = New Size(90, 34)
        ' Icon keys are shared: the Reply button reuses the notes tab icon, and the History button
        ' reuses the activity tab icon.
        NoteSave.ImageOptions.SvgImage = CType(res.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        NoteReply.ImageOptions.SvgImage = CType(res.GetObject("WorkspaceNotes.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        NoteCorrect.ImageOptions.SvgImage = CType(res.GetObject("WorkspaceEdit.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        NoteHide.ImageOptions.SvgImage = CType(res.GetObject("MenuDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        NoteHistory.ImageOptions.SvgImage = CType(res.GetObject("WorkspaceVersions.SvgImage"), DevExpress.Utils.Svg.SvgImage)

        NoteSave.ImageOptions.SvgImageSize = New Size(16, 16)
        ' Only the Save button gets CommonPalette colorization, so its icon is tinted differently
        ' from the other four.
        NoteSave.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.CommonPalette

        NoteReply.ImageOptions.SvgImageSize = New Size(16, 16)
        NoteCorrect.ImageOptions.SvgImageSize = New Size(16, 16)
        NoteHide.ImageOptions.SvgImageSize = New Size(16, 16)
        NoteHistory.ImageOptions.SvgImageSize = New Size(16, 16)

        ' In the right-to-left flow, the first button added (Save) sits at the right edge and
        ' History ends up leftmost.
        actions.Controls.AddRange({NoteSave, NoteReply, NoteCorrect, NoteHide, NoteHistory})
        ' Adding order sets the dock layout. The actions panel, added last, docks first at the
        ' very bottom, the memo box docks just above it, and the grid fills the remaining space.
        NotesTab.Controls.Add(NotesGrid)
        NotesTab.Controls.Add(NoteInput)
        NotesTab.Controls.Add(actions)
        EventsTab.Controls.Add(EventsGrid)
        ReviewPanel.Controls.Add(ReviewTabs)
        ReviewPanel.Controls.Add(ReviewTitle)
        ' BringToFront moves the panel to the front of Panel1's z-order. This lets it draw over
        ' overlapping siblings and also changes its place in Panel1's dock order.
        ArchiveSplit.Panel1.Controls.Add(ReviewPanel)
        ReviewPanel.BringToFront()
    End Sub


End Class
