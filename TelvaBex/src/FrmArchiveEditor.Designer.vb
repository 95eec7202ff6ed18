<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmArchiveEditor
    Inherits DevExpress.XtraEditors.XtraForm
    Friend WithEvents Canvas As VelratoArchiveCanvas
    Friend WithEvents EditSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditDescription As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PageCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EditPen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditArrow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditLine As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditRectangle As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditEllipse As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditHighlight As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditText As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditMove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditErase As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditCrop As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditRotate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditBrightness As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditContrast As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditColor As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditWidth As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditUndo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditRedo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditPrevious As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditZoomIn As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditZoomOut As DevExpress.XtraEditors.SimpleButton

    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmScanner))
        Text = "تحرير الأرشيف"
        IconOptions.Image = My.Resources.OS_png
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True
        Font = New Font("Segoe UI", 10.0F)
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(1160, 760)
        MinimumSize = New Size(800, 580)
        Dim tools As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True, .WrapContents = True, .RightToLeft = RightToLeft.Yes}
        Dim footer As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .WrapContents = True, .RightToLeft = RightToLeft.Yes}
        Canvas = New VelratoArchiveCanvas With {.Dock = DockStyle.Fill}
        EditSave = New DevExpress.XtraEditors.SimpleButton With {.Text = "حفظ إصدار", .Size = New Size(140, 40)}
        EditSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditSave.ImageOptions.SvgImageSize = New Size(20, 20)
        EditSave.ImageOptions.SvgImageColorizationMode = DevExpress.Utils.SvgImageColorizationMode.Full
        EditDescription = New DevExpress.XtraEditors.TextEdit With {.Width = 420}
        EditDescription.Properties.NullValuePrompt = "وصف مختصر للتعديل"
        PageCaption = New DevExpress.XtraEditors.LabelControl With {.Padding = New Padding(8)}
        footer.Controls.AddRange(New Control() {EditSave, EditDescription, PageCaption})

        EditPen = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditPen", .Text = "قلم", .Tag = "Pen", .Size = New Size(94, 36)}
        EditPen.ImageOptions.SvgImage = CType(resources.GetObject("EditPen.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditPen.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditPen)

        EditArrow = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditArrow", .Text = "سهم", .Tag = "Arrow", .Size = New Size(94, 36)}
        EditArrow.ImageOptions.SvgImage = CType(resources.GetObject("EditArrow.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditArrow.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditArrow)

        EditLine = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditLine", .Text = "خط", .Tag = "Line", .Size = New Size(94, 36)}
        EditLine.ImageOptions.SvgImage = CType(resources.GetObject("EditLine.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditLine.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditLine)

        EditRectangle = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditRectangle", .Text = "مستطيل", .Tag = "Rectangle", .Size = New Size(94, 36)}
        EditRectangle.ImageOptions.SvgImage = CType(resources.GetObject("EditRectangle.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditRectangle.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditRectangle)

        EditEllipse = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditEllipse", .Text = "دائرة", .Tag = "Ellipse", .Size = New Size(94, 36)}
        EditEllipse.ImageOptions.SvgImage = CType(resources.GetObject("EditEllipse.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditEllipse.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditEllipse)

        EditHighlight = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditHighlight", .Text = "تحديد", .Tag = "Highlight", .Size = New Size(94, 36)}
        EditHighlight.ImageOptions.SvgImage = CType(resources.GetObject("EditHighlight.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditHighlight.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditHighlight)

        EditText = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditText", .Text = "نص عربي", .Tag = "Text", .Size = New Size(94, 36)}
        EditText.ImageOptions.SvgImage = CType(resources.GetObject("EditText.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditText.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditText)

        EditMove = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditMove", .Text = "تحريك", .Tag = "Move", .Size = New Size(94, 36)}
        EditMove.ImageOptions.SvgImage = CType(resources.GetObject("EditMove.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditMove.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditMove)

        EditErase = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditErase", .Text = "حذف علامة", .Tag = "Erase", .Size = New Size(94, 36)}
        EditErase.ImageOptions.SvgImage = CType(resources.GetObject("EditErase.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditErase.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditErase)

        EditCrop = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditCrop", .Text = "قص", .Tag = "Crop", .Size = New Size(94, 36)}
        EditCrop.ImageOptions.SvgImage = CType(resources.GetObject("EditCrop.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditCrop.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditCrop)

        EditRotate = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditRotate", .Text = "دوران", .Tag = "", .Size = New Size(94, 36)}
        EditRotate.ImageOptions.SvgImage = CType(resources.GetObject("EditRotate.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditRotate.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditRotate)

        EditBrightness = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditBrightness", .Text = "سطوع", .Tag = "", .Size = New Size(94, 36)}
        EditBrightness.ImageOptions.SvgImage = CType(resources.GetObject("EditBrightness.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditBrightness.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditBrightness)

        EditContrast = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditContrast", .Text = "تباين", .Tag = "", .Size = New Size(94, 36)}
        EditContrast.ImageOptions.SvgImage = CType(resources.GetObject("EditContrast.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditContrast.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditContrast)

        EditColor = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditColor", .Text = "لون", .Tag = "", .Size = New Size(94, 36)}
        EditColor.ImageOptions.SvgImage = CType(resources.GetObject("EditColor.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditColor.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditColor)

        EditWidth = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditWidth", .Text = "سماكة", .Tag = "", .Size = New Size(94, 36)}
        EditWidth.ImageOptions.SvgImage = CType(resources.GetObject("EditWidth.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditWidth.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditWidth)

        EditUndo = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditUndo", .Text = "تراجع", .Tag = "", .Size = New Size(94, 36)}
        EditUndo.ImageOptions.SvgImage = CType(resources.GetObject("EditUndo.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditUndo.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditUndo)

        EditRedo = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditRedo", .Text = "إعادة", .Tag = "", .Size = New Size(94, 36)}
        EditRedo.ImageOptions.SvgImage = CType(resources.GetObject("EditRedo.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditRedo.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditRedo)

        EditPrevious = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditPrevious", .Text = "السابق", .Tag = "", .Size = New Size(94, 36)}
        EditPrevious.ImageOptions.SvgImage = CType(resources.GetObject("EditPrevious.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditPrevious.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditPrevious)

        EditNext = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditNext", .Text = "التالي", .Tag = "", .Size = New Size(94, 36)}
        EditNext.ImageOptions.SvgImage = CType(resources.GetObject("EditNext.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditNext.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditNext)

        EditZoomIn = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditZoomIn", .Text = "تكبير", .Tag = "", .Size = New Size(94, 36)}
        EditZoomIn.ImageOptions.SvgImage = CType(resources.GetObject("EditZoomIn.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditZoomIn.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditZoomIn)

        EditZoomOut = New DevExpress.XtraEditors.SimpleButton With {.Name = "EditZoomOut", .Text = "تصغير", .Tag = "", .Size = New Size(94, 36)}
        EditZoomOut.ImageOptions.SvgImage = CType(resources.GetObject("EditZoomOut.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        EditZoomOut.ImageOptions.SvgImageSize = New Size(16, 16)
        tools.Controls.Add(EditZoomOut)

        Controls.Add(Canvas)
        Controls.Add(tools)
        Controls.Add(footer)
    End Sub
End Class
