Partial Class FrmLabTemplateMap
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents PrintNoteCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickLabelCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickKindCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickUnitCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickExpectedCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MenuDesign As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRestore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRefresh As System.Windows.Forms.ToolStripMenuItem

    Private Enum OrderResort As Integer
        Skip = 0
        Immediate = 1
        AfterEvent = 2
    End Enum
End Class
