Partial Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Me.BtnAddAmalCost.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnAddAmalCost.Location = New System.Drawing.Point(37, 41)
        Me.BtnAddAmalCost.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.BtnAddAmalCost.Name = "BtnAddAmalCost"
        Me.BtnAddAmalCost.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddAmalCost.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.[True]
        Me.BtnAddAmalCost.Size = New System.Drawing.Size(22, 22)
        Me.BtnAddAmalCost.TabIndex = 12
        Me.BtnAddAmalCost.ToolTip = "إختيار المنتج"
        '
        'AmalQema
        '
        Me.AmalQema.EnterMoveNextControl = True
        Me.AmalQema.Location = New System.Drawing.Point(566, 41)
        Me.AmalQema.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.AmalQema.Name = "AmalQema"
        Me.AmalQema.Properties.Appearance.Options.UseTextOptions = True
        Me.AmalQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AmalQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AmalQema.Size = New System.Drawing.Size(106, 22)
        Me.AmalQema.TabIndex = 9
        Me.AmalQema.Tag = ""
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(678, 46)
        Me.LabelControl22.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl22.TabIndex = 8
        Me.LabelControl22.Text = "قيمة العمل :"
        '
        'AmalNote
        '
        Me.AmalNote.EnterMoveNextControl = True
        Me.AmalNote.Location = New System.Drawing.Point(65, 41)
        Me.AmalNote.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.AmalNote.Name = "AmalNote"
        Me.AmalNote.Size = New System.Drawing.Size(408, 22)
        Me.AmalNote.TabIndex = 11
        Me.AmalNote.Tag = "*"
        '
        'LabelControl23
        '
        Me.LabelControl23.Location = New System.Drawing.Point(478, 46)
        Me.LabelControl23.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl23.Name = "LabelControl23"
        Me.LabelControl23.Size = New System.Drawing.Size(79, 13)
        Me.LabelControl23.TabIndex = 10
        Me.LabelControl23.Text = "الـبـــيــــــــــــــــــــان :"
        '
        'LabelControl24
        '
        Me.LabelControl24.Location = New System.Drawing.Point(910, 46)
        Me.LabelControl24.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl24.Name = "LabelControl24"
        Me.LabelControl24.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl24.TabIndex = 5
        Me.LabelControl24.Text = "اسم الحساب :"
        '
        'IDNumber
        '
        Me.IDNumber.EnterMoveNextControl = True
        Me.IDNumber.Location = New System.Drawing.Point(975, 42)
        Me.IDNumber.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.IDNumber.Name = "IDNumber"
        Me.IDNumber.Tag = "CLEAR"
        Me.IDNumber.Properties.ReadOnly = True
        Me.IDNumber.Size = New System.Drawing.Size(12, 22)
        Me.IDNumber.TabIndex = 6
        Me.IDNumber.TabStop = False
        Me.IDNumber.ToolTip = "IDNumber"
        Me.IDNumber.Visible = False
        '
        'AmalTreeID
        '
        Me.AmalTreeID.EnterMoveNextControl = True
        Me.AmalTreeID.Location = New System.Drawing.Point(894, 41)
        Me.AmalTreeID.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.AmalTreeID.Name = "AmalTreeID"
        Me.AmalTreeID.Properties.ReadOnly = True
        Me.AmalTreeID.Size = New System.Drawing.Size(12, 22)
        Me.AmalTreeID.TabIndex = 6
        Me.AmalTreeID.TabStop = False
        Me.AmalTreeID.ToolTip = "رقم العملية"
        Me.AmalTreeID.Visible = False
        '
        'AmalTreeName
        '
        Me.AmalTreeName.EnterMoveNextControl = True
        Me.AmalTreeName.Location = New System.Drawing.Point(743, 41)
        Me.AmalTreeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AmalTreeName.Name = "AmalTreeName"
        Me.AmalTreeName.Properties.Appearance.Options.UseTextOptions = True
        Me.AmalTreeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AmalTreeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AmalTreeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AmalTreeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.AmalTreeName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AmalTreeName.Size = New System.Drawing.Size(163, 22)
        Me.AmalTreeName.TabIndex = 7
        Me.AmalTreeName.Tag = ""
        '
        'GarmetraAmalName_2
        '
        Me.GarmetraAmalName_2.Location = New System.Drawing.Point(566, 7)
        Me.GarmetraAmalName_2.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.GarmetraAmalName_2.Name = "GarmetraAmalName_2"
        Me.GarmetraAmalName_2.Properties.ReadOnly = True
        Me.GarmetraAmalName_2.Size = New System.Drawing.Size(340, 22)
        Me.GarmetraAmalName_2.TabIndex = 1
        Me.GarmetraAmalName_2.TabStop = False
        Me.GarmetraAmalName_2.Tag = "CLEAR"
        '
        'LabelControl35
        '
        Me.LabelControl35.Location = New System.Drawing.Point(910, 12)
        Me.LabelControl35.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.LabelControl35.Name = "LabelControl35"
        Me.LabelControl35.Size = New System.Drawing.Size(70, 13)
        Me.LabelControl35.TabIndex = 0
        Me.LabelControl35.Text = "اسم أمر العمل :"
        '
        'LabelControl43
        '
        Me.LabelControl43.Location = New System.Drawing.Point(478, 12)
        Me.LabelControl43.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl43.Name = "LabelControl43"
        Me.LabelControl43.Size = New System.Drawing.Size(80, 13)
        Me.LabelControl43.TabIndex = 2
        Me.LabelControl43.Text = "وصف أمر العمل :"
        '
        'AmarAmalWasf_2
        '
        Me.AmarAmalWasf_2.EditValue = ""
        Me.AmarAmalWasf_2.Location = New System.Drawing.Point(11, 7)
        Me.AmarAmalWasf_2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.AmarAmalWasf_2.Name = "AmarAmalWasf_2"
        Me.AmarAmalWasf_2.Properties.Appearance.Options.UseTextOptions = True
        Me.AmarAmalWasf_2.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AmarAmalWasf_2.Properties.ReadOnly = True
        Me.AmarAmalWasf_2.Size = New System.Drawing.Size(462, 22)
        Me.AmarAmalWasf_2.TabIndex = 3
        Me.AmarAmalWasf_2.TabStop = False
        Me.AmarAmalWasf_2.Tag = "CLEAR"
        Me.AmarAmalWasf_2.ToolTip = "شرح تفصيلي للعمل المطلوب، يتضمن الخطوات أو النتيجة النهائية المرجوة."
        '
        'FrmGarmetraAmal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1003, 640)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "GarmetraAmalID"
        Me.SaveStatus.RecordNumberControlName = "DocumentNo"
        Me.SaveStatus.RecordTitleControlName = "GarmetraAmalName"
        Me.SaveStatus.TrackedInputControlNames = "DocumentNo;DocumentDate;GarmetraAmalName;TreeName;TreeCostName;StoreName;ItemName;Uni" &
    "tName;Kmia;Sar;Sum;FatoraKmia;GarmetraAmalTahmelValue;GarmetraAmalState;GarmetraAmalType;AsasAl" &
    "tahmel;ProjectName;BranchName"
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmGarmetraAmal"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "أوامر العمل"
        Me.Text = "أوامر العمل"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl5.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.GarmetraAmalType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalCostQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefultCurrName2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefultAsasUnit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalCost.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalTahmelValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupEntaj, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupEntaj.ResumeLayout(False)
        Me.GroupEntaj.PerformLayout()
        CType(Me.ItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Sum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StoreName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Kmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FatoraKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitKmia.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnitName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AsasAltahmel.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefultCurrName1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AltahmelQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EntajLine.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalDateClose.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalDateClose.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalDateFinish.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalDateFinish.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalDateStart.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalDateStart.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalTasnef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEdit2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmarAmalWasf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmarAmalNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPageGarmetraAmal.ResumeLayout(False)
        Me.XtraTabPageAmalCost.ResumeLayout(False)
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        CType(Me.GroupAmalCost, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupAmalCost.ResumeLayout(False)
        Me.GroupAmalCost.PerformLayout()
        CType(Me.AmalQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmalNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmalTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmalTreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName_2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmarAmalWasf_2.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClassificationEditor.Name = "ClassificationEditor"
        Me.ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        Me.ClassificationEditor.Visible = False
        Me.ClassificationHeader.Name = "ClassificationHeader"
        Me.ClassificationHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.ClassificationHeader.Height = 28
        Me.ClassificationHeader.Visible = False
        Me.ClassificationHeader.Controls.Add(Me.ClassificationEditor)
        Me.GroupControl1.Controls.Add(Me.ClassificationHeader)
        Me.ResumeLayout(False)
        Me.PerformLayout()
        Me.DeletedDocumentLable.Name = "DeletedDocumentLable"
        Me.DeletedDocumentLable.Text = "مستند محذوف"
        Me.DeletedDocumentLable.Visible = False

    End Sub

End Class
