Partial Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidMaly))
        '
        'BarEditQaid
        '
        Me.BarEditQaid.Caption = "تعديل القيد"
        Me.BarEditQaid.Id = 1
        Me.BarEditQaid.ImageOptions.SvgImage = CType(resources.GetObject("BarEditQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarEditQaid.Name = "BarEditQaid"
        '
        'BarDeleteQaid
        '
        Me.BarDeleteQaid.Caption = "حذف السطر"
        Me.BarDeleteQaid.Id = 2
        Me.BarDeleteQaid.ImageOptions.SvgImage = CType(resources.GetObject("BarDeleteQaid.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BarDeleteQaid.Name = "BarDeleteQaid"
        '
        'BarOrderUp
        '
        Me.BarOrderUp.Caption = "تحريك السطر لأعلى"
        Me.BarOrderUp.Id = 3
        Me.BarOrderUp.Name = "BarOrderUp"
        Me.BarOrderUp.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("OrderUpSvg")))))
        '
        'BarOrderDown
        '
        Me.BarOrderDown.Caption = "تحريك السطر لأسفل"
        Me.BarOrderDown.Id = 4
        Me.BarOrderDown.Name = "BarOrderDown"
        Me.BarOrderDown.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("OrderDownSvg")))))
        '
        'BarOrderSave
        '
        Me.BarOrderSave.Caption = "حفظ ترتيب الأسطر"
        Me.BarOrderSave.Id = 5
        Me.BarOrderSave.Name = "BarOrderSave"
        Me.BarOrderSave.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("OrderSaveSvg")))))
        '
        'PopupMenu1
        '
        Me.PopupMenu1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarTreeHaraka), New DevExpress.XtraBars.LinkPersistInfo(Me.BarEditQaid), New DevExpress.XtraBars.LinkPersistInfo(Me.BarDeleteQaid), New DevExpress.XtraBars.LinkPersistInfo(Me.BarOrderUp, True), New DevExpress.XtraBars.LinkPersistInfo(Me.BarOrderDown), New DevExpress.XtraBars.LinkPersistInfo(Me.BarOrderSave)})
        Me.PopupMenu1.Manager = Me.BarManager1
        Me.PopupMenu1.Name = "PopupMenu1"
        '
        'LblTitel
        '
        Me.LblTitel.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LblTitel.Appearance.Options.UseFont = True
        Me.LblTitel.Appearance.Options.UseTextOptions = True
        Me.LblTitel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblTitel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblTitel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblTitel.Location = New System.Drawing.Point(0, 0)
        Me.LblTitel.Margin = New System.Windows.Forms.Padding(4, 1, 4, 1)
        Me.LblTitel.Name = "LblTitel"
        Me.LblTitel.Size = New System.Drawing.Size(938, 23)
        Me.LblTitel.TabIndex = 104
        '
        'FrmQaidMaly
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(938, 619)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "QaidID"
        Me.SaveStatus.RecordNumberControlName = "DocumentNo"
        Me.SaveStatus.RecordTitleControlName = "LblTitel"
        Me.SaveStatus.TrackedInputControlNames = "QaidID;DocumentNo;DocumentDate;QaidNote;ReminderDate;ReminderTime;ReminderNote;" &
                                                  "BranchName;GridControl1;TreeName;TreeCostName;ProjectName;ProjectItemName;CurrName;CurrSarf;Currma;Currda;Note" &
                                                  ";GarmetraAmalName;GarmetraAmalHarakaType;TreeName_Erad"
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelControl2)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelControl1)
        ClassificationEditor.Name = "ClassificationEditor"
        ClassificationEditor.Dock = System.Windows.Forms.DockStyle.Right
        ClassificationEditor.Size = New System.Drawing.Size(30, 28)
        ClassificationEditor.Visible = False
        LblTitel.Controls.Add(ClassificationEditor)
        Me.Controls.Add(Me.LblTitel)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.BarDockControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.BarDockControl2)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmQaidMaly"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Tag = "المحاسبة المالية"
        Me.Text = "القيود المالية"
        CType(Me.BtnImageEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupInVisibleField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupInVisibleField.ResumeLayout(False)
        Me.GroupInVisibleField.PerformLayout()
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.QaidSequencePanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.QaidSequencePanel.ResumeLayout(False)
        Me.QaidHeaderTable.ResumeLayout(False)
        Me.QaidHeaderTable.PerformLayout()
        CType(Me.ChKhazenaQemaDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.KhazenaMelsavelAlbaky.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtUserKhazenaQema.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupQaidRow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupQaidRow.ResumeLayout(False)
        Me.GroupQaidRow.PerformLayout()
        Me.SettlementTable.ResumeLayout(False)
        Me.SettlementButtonsTable.ResumeLayout(False)
        Me.SettlementAccountTable.ResumeLayout(False)
        CType(Me.GroupGarmetraAmal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupGarmetraAmal.ResumeLayout(False)
        Me.GroupGarmetraAmal.PerformLayout()
        CType(Me.GarmetraAmalHarakaType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalState.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupErad, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupErad.ResumeLayout(False)
        Me.GroupErad.PerformLayout()
        CType(Me.TreeID_Erad.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName_Erad.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IsQaidFirst.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupDefultCurrQema, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupDefultCurrQema.ResumeLayout(False)
        Me.GroupDefultCurrQema.PerformLayout()
        CType(Me.da.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrSarf.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Currda.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IDNumber.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Note.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidProjectItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Currma.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReminderNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SaveTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QaidMalyID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidCurrency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidTreeCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidLineDate.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidLineDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidProjectItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidLineOptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidGarmetraAmal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemQaidGarmetraAmalHarakaType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl2.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.AlfarqAlmaly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SumDa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SumMa.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
