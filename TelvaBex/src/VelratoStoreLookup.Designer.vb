Imports DevExpress.XtraEditors

Partial Class VelratoStoreLookup
    Inherits UserControl

    Friend nameEditor As ComboBoxEdit
    Friend idEditor As TextEdit

    Private Sub InitializeComponent()
        Size = New Size(250, 34)
        Margin = New Padding(3)
        RightToLeft = System.Windows.Forms.RightToLeft.Yes

        nameEditor = New ComboBoxEdit With {
            .Dock = DockStyle.Fill
        }
        nameEditor.Properties.AutoHeight = False
        nameEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        nameEditor.Properties.Buttons.Clear()
        nameEditor.Properties.Buttons.AddRange({
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis),
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)
        })
        nameEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        nameEditor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        idEditor = New TextEdit With {
            .Visible = False,
            .Text = "0"
        }

        Controls.Add(nameEditor)
        Controls.Add(idEditor)
    End Sub
End Class
