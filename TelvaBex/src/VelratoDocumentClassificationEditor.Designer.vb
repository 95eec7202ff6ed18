<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VelratoDocumentClassificationEditor
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VelratoDocumentClassificationEditor))
        Me.LevelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DocumentClassification = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.ClassificationIcons = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.NoteTips = New DevExpress.Utils.ToolTipController(Me.components)
        Me.CommitTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.DocumentClassification.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ClassificationIcons
        '
        Me.ClassificationIcons.ImageSize = New System.Drawing.Size(20, 20)
        Me.ClassificationIcons.Add("normal", CType(resources.GetObject("ClassificationIcons.normal"), DevExpress.Utils.Svg.SvgImage))
        Me.ClassificationIcons.Add("secret", CType(resources.GetObject("ClassificationIcons.secret"), DevExpress.Utils.Svg.SvgImage))
        Me.ClassificationIcons.Add("topsecret", CType(resources.GetObject("ClassificationIcons.topsecret"), DevExpress.Utils.Svg.SvgImage))
        '
        'LevelButton
        '
        Me.LevelButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LevelButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.None
        Me.LevelButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.LevelButton.ImageOptions.SvgImage = CType(resources.GetObject("LevelButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LevelButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.LevelButton.Name = "LevelButton"
        Me.LevelButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.LevelButton.AllowFocus = False
        Me.LevelButton.TabStop = False
        Me.LevelButton.Text = ""
        Me.LevelButton.ToolTip = "درجة السرية: عادي"
        Me.LevelButton.ToolTipController = Me.NoteTips
        Me.LevelButton.AccessibleName = "درجة السرية"
        Me.LevelButton.Cursor = System.Windows.Forms.Cursors.Hand
        '
        'DocumentClassification
        '
        Me.DocumentClassification.Location = New System.Drawing.Point(0, 0)
        Me.DocumentClassification.Name = "DocumentClassification"
        Me.DocumentClassification.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("عادي", CType(0, Object), 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("سري", CType(1, Object), 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("سري للغاية", CType(2, Object), 2)})
        Me.DocumentClassification.Properties.SmallImages = Me.ClassificationIcons
        Me.DocumentClassification.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DocumentClassification.Size = New System.Drawing.Size(1, 1)
        Me.DocumentClassification.TabStop = False
        Me.DocumentClassification.Tag = "index"
        Me.DocumentClassification.EditValue = CType(0, Object)
        Me.DocumentClassification.Visible = False
        '
        'NoteTips
        '
        Me.NoteTips.AutoPopDelay = 4000
        Me.NoteTips.Rounded = True
        Me.NoteTips.ToolTipType = DevExpress.Utils.ToolTipType.Standard
        '
        'CommitTimer
        '
        Me.CommitTimer.Interval = 500
        '
        'VelratoDocumentClassificationEditor
        '
        Me.Controls.Add(Me.LevelButton)
        Me.Controls.Add(Me.DocumentClassification)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "DocumentClassificationEditor"
        Me.Padding = New System.Windows.Forms.Padding(0)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(30, 28)
        CType(Me.DocumentClassification.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LevelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DocumentClassification As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend ClassificationIcons As DevExpress.Utils.SvgImageCollection
    Friend NoteTips As DevExpress.Utils.ToolTipController
    Friend WithEvents CommitTimer As System.Windows.Forms.Timer

End Class
