namespace TaldeTra
{
    partial class FrmSilaScanner
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmSilaScanner));
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.autoShoot = new System.Windows.Forms.CheckBox();
            this.groupBox13 = new System.Windows.Forms.GroupBox();
            this.removeGround = new System.Windows.Forms.CheckBox();
            this.exchangeUpDown = new System.Windows.Forms.Button();
            this.turnRight = new System.Windows.Forms.Button();
            this.exchangeLeftRight = new System.Windows.Forms.Button();
            this.turnLeft = new System.Windows.Forms.Button();
            this.groupBox12 = new System.Windows.Forms.GroupBox();
            this.selectMode = new System.Windows.Forms.ComboBox();
            this.groupBox11 = new System.Windows.Forms.GroupBox();
            this.selectDevice = new System.Windows.Forms.ComboBox();
            this.groupBox10 = new System.Windows.Forms.GroupBox();
            this.compoundShoot = new System.Windows.Forms.CheckBox();
            this.groupBox9 = new System.Windows.Forms.GroupBox();
            this.edit_Timer = new System.Windows.Forms.TextBox();
            this.openTimer = new System.Windows.Forms.CheckBox();
            this.groupBox8 = new System.Windows.Forms.GroupBox();
            this.SavePath = new System.Windows.Forms.TextBox();
            this.groupBox6 = new System.Windows.Forms.GroupBox();
            this.rectify = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.selectResolution = new System.Windows.Forms.ComboBox();
            this.openProperty = new System.Windows.Forms.Button();
            this.closeVideo = new System.Windows.Forms.Button();
            this.openVideo = new System.Windows.Forms.Button();
            this.eloamView = new System.Windows.Forms.PictureBox();
            this.eloamThumbnail = new System.Windows.Forms.PictureBox();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.barcode = new System.Windows.Forms.CheckBox();
            this.Recorde = new System.Windows.Forms.Button();
            this.StopRecorde = new System.Windows.Forms.Button();
            this.PanelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.shoot = new DevExpress.XtraEditors.SimpleButton();
            this.BtnNew = new DevExpress.XtraEditors.SimpleButton();
            this.BtnDelete = new DevExpress.XtraEditors.SimpleButton();
            this.BtnSave = new DevExpress.XtraEditors.SimpleButton();
            this.groupControlSetting = new DevExpress.XtraEditors.GroupControl();
            this.BtnMoreSetting = new DevExpress.XtraEditors.SimpleButton();
            this.groupBox2.SuspendLayout();
            this.groupBox13.SuspendLayout();
            this.groupBox12.SuspendLayout();
            this.groupBox11.SuspendLayout();
            this.groupBox10.SuspendLayout();
            this.groupBox9.SuspendLayout();
            this.groupBox8.SuspendLayout();
            this.groupBox6.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.eloamView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.eloamThumbnail)).BeginInit();
            this.groupBox5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).BeginInit();
            this.PanelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupControlSetting)).BeginInit();
            this.groupControlSetting.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.autoShoot);
            this.groupBox2.Location = new System.Drawing.Point(4, 358);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(301, 32);
            this.groupBox2.TabIndex = 46;
            this.groupBox2.TabStop = false;
            // 
            // autoShoot
            // 
            this.autoShoot.AutoSize = true;
            this.autoShoot.Location = new System.Drawing.Point(3, 9);
            this.autoShoot.Name = "autoShoot";
            this.autoShoot.Size = new System.Drawing.Size(166, 17);
            this.autoShoot.TabIndex = 34;
            this.autoShoot.Text = "Auto Continuous Shooting";
            this.autoShoot.UseVisualStyleBackColor = true;
            this.autoShoot.CheckedChanged += new System.EventHandler(this.autoShoot_CheckedChanged);
            // 
            // groupBox13
            // 
            this.groupBox13.Controls.Add(this.removeGround);
            this.groupBox13.Location = new System.Drawing.Point(4, 322);
            this.groupBox13.Name = "groupBox13";
            this.groupBox13.Size = new System.Drawing.Size(301, 32);
            this.groupBox13.TabIndex = 43;
            this.groupBox13.TabStop = false;
            // 
            // removeGround
            // 
            this.removeGround.AutoSize = true;
            this.removeGround.Location = new System.Drawing.Point(3, 9);
            this.removeGround.Name = "removeGround";
            this.removeGround.Size = new System.Drawing.Size(132, 17);
            this.removeGround.TabIndex = 16;
            this.removeGround.Text = "Remove Background";
            this.removeGround.UseVisualStyleBackColor = true;
            this.removeGround.CheckedChanged += new System.EventHandler(this.removeGround_CheckedChanged);
            // 
            // exchangeUpDown
            // 
            this.exchangeUpDown.Location = new System.Drawing.Point(225, 214);
            this.exchangeUpDown.Name = "exchangeUpDown";
            this.exchangeUpDown.Size = new System.Drawing.Size(74, 32);
            this.exchangeUpDown.TabIndex = 50;
            this.exchangeUpDown.Text = "Up-Down";
            this.exchangeUpDown.UseVisualStyleBackColor = true;
            this.exchangeUpDown.Click += new System.EventHandler(this.exchangeUpDown_Click);
            // 
            // turnRight
            // 
            this.turnRight.Location = new System.Drawing.Point(70, 214);
            this.turnRight.Name = "turnRight";
            this.turnRight.Size = new System.Drawing.Size(55, 32);
            this.turnRight.TabIndex = 49;
            this.turnRight.Text = "Right";
            this.turnRight.UseVisualStyleBackColor = true;
            this.turnRight.Click += new System.EventHandler(this.turnRight_Click);
            // 
            // exchangeLeftRight
            // 
            this.exchangeLeftRight.Location = new System.Drawing.Point(149, 214);
            this.exchangeLeftRight.Name = "exchangeLeftRight";
            this.exchangeLeftRight.Size = new System.Drawing.Size(74, 32);
            this.exchangeLeftRight.TabIndex = 48;
            this.exchangeLeftRight.Text = "Left-right";
            this.exchangeLeftRight.UseVisualStyleBackColor = true;
            this.exchangeLeftRight.Click += new System.EventHandler(this.exchangeLeftRight_Click);
            // 
            // turnLeft
            // 
            this.turnLeft.Location = new System.Drawing.Point(13, 214);
            this.turnLeft.Name = "turnLeft";
            this.turnLeft.Size = new System.Drawing.Size(55, 32);
            this.turnLeft.TabIndex = 47;
            this.turnLeft.Text = "Left";
            this.turnLeft.UseVisualStyleBackColor = true;
            this.turnLeft.Click += new System.EventHandler(this.turnLeft_Click);
            // 
            // groupBox12
            // 
            this.groupBox12.Controls.Add(this.selectMode);
            this.groupBox12.Location = new System.Drawing.Point(4, 84);
            this.groupBox12.Name = "groupBox12";
            this.groupBox12.Size = new System.Drawing.Size(130, 52);
            this.groupBox12.TabIndex = 40;
            this.groupBox12.TabStop = false;
            this.groupBox12.Text = "Mode：";
            // 
            // selectMode
            // 
            this.selectMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.selectMode.FormattingEnabled = true;
            this.selectMode.Location = new System.Drawing.Point(8, 22);
            this.selectMode.Name = "selectMode";
            this.selectMode.Size = new System.Drawing.Size(113, 21);
            this.selectMode.TabIndex = 10;
            this.selectMode.SelectedIndexChanged += new System.EventHandler(this.selectMode_SelectedIndexChanged);
            // 
            // groupBox11
            // 
            this.groupBox11.Controls.Add(this.selectDevice);
            this.groupBox11.Location = new System.Drawing.Point(5, 25);
            this.groupBox11.Name = "groupBox11";
            this.groupBox11.Size = new System.Drawing.Size(130, 52);
            this.groupBox11.TabIndex = 39;
            this.groupBox11.TabStop = false;
            this.groupBox11.Text = "Device：";
            // 
            // selectDevice
            // 
            this.selectDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.selectDevice.FormattingEnabled = true;
            this.selectDevice.Location = new System.Drawing.Point(8, 22);
            this.selectDevice.Name = "selectDevice";
            this.selectDevice.Size = new System.Drawing.Size(113, 21);
            this.selectDevice.TabIndex = 10;
            this.selectDevice.SelectedIndexChanged += new System.EventHandler(this.selectDevice_SelectedIndexChanged);
            // 
            // groupBox10
            // 
            this.groupBox10.Controls.Add(this.compoundShoot);
            this.groupBox10.Location = new System.Drawing.Point(4, 419);
            this.groupBox10.Name = "groupBox10";
            this.groupBox10.Size = new System.Drawing.Size(301, 32);
            this.groupBox10.TabIndex = 44;
            this.groupBox10.TabStop = false;
            // 
            // compoundShoot
            // 
            this.compoundShoot.AutoSize = true;
            this.compoundShoot.Location = new System.Drawing.Point(3, 9);
            this.compoundShoot.Name = "compoundShoot";
            this.compoundShoot.Size = new System.Drawing.Size(70, 17);
            this.compoundShoot.TabIndex = 20;
            this.compoundShoot.Text = "combine";
            this.compoundShoot.UseVisualStyleBackColor = true;
            this.compoundShoot.CheckedChanged += new System.EventHandler(this.compoundShoot_CheckedChanged);
            // 
            // groupBox9
            // 
            this.groupBox9.Controls.Add(this.edit_Timer);
            this.groupBox9.Controls.Add(this.openTimer);
            this.groupBox9.Location = new System.Drawing.Point(4, 385);
            this.groupBox9.Name = "groupBox9";
            this.groupBox9.Size = new System.Drawing.Size(301, 39);
            this.groupBox9.TabIndex = 45;
            this.groupBox9.TabStop = false;
            // 
            // edit_Timer
            // 
            this.edit_Timer.Location = new System.Drawing.Point(184, 11);
            this.edit_Timer.MaxLength = 5;
            this.edit_Timer.Name = "edit_Timer";
            this.edit_Timer.Size = new System.Drawing.Size(113, 22);
            this.edit_Timer.TabIndex = 19;
            this.edit_Timer.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.edit_Timer.TextChanged += new System.EventHandler(this.edit_Timer_TextChanged);
            // 
            // openTimer
            // 
            this.openTimer.AutoSize = true;
            this.openTimer.Location = new System.Drawing.Point(3, 14);
            this.openTimer.Name = "openTimer";
            this.openTimer.Size = new System.Drawing.Size(185, 17);
            this.openTimer.TabIndex = 17;
            this.openTimer.Text = "Timed Continuous Shooting (s)";
            this.openTimer.UseVisualStyleBackColor = true;
            this.openTimer.CheckedChanged += new System.EventHandler(this.openTimer_CheckedChanged);
            // 
            // groupBox8
            // 
            this.groupBox8.Controls.Add(this.SavePath);
            this.groupBox8.Location = new System.Drawing.Point(4, 461);
            this.groupBox8.Name = "groupBox8";
            this.groupBox8.Size = new System.Drawing.Size(301, 49);
            this.groupBox8.TabIndex = 42;
            this.groupBox8.TabStop = false;
            this.groupBox8.Text = "Path：";
            // 
            // SavePath
            // 
            this.SavePath.Location = new System.Drawing.Point(9, 21);
            this.SavePath.Name = "SavePath";
            this.SavePath.Size = new System.Drawing.Size(288, 22);
            this.SavePath.TabIndex = 22;
            // 
            // groupBox6
            // 
            this.groupBox6.Controls.Add(this.rectify);
            this.groupBox6.Location = new System.Drawing.Point(4, 289);
            this.groupBox6.Name = "groupBox6";
            this.groupBox6.Size = new System.Drawing.Size(301, 32);
            this.groupBox6.TabIndex = 41;
            this.groupBox6.TabStop = false;
            // 
            // rectify
            // 
            this.rectify.AutoSize = true;
            this.rectify.Location = new System.Drawing.Point(3, 9);
            this.rectify.Name = "rectify";
            this.rectify.Size = new System.Drawing.Size(108, 17);
            this.rectify.TabIndex = 16;
            this.rectify.Text = "Auto Correction";
            this.rectify.UseVisualStyleBackColor = true;
            this.rectify.CheckedChanged += new System.EventHandler(this.rectify_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.selectResolution);
            this.groupBox1.Location = new System.Drawing.Point(141, 84);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(164, 52);
            this.groupBox1.TabIndex = 38;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Resolution：";
            // 
            // selectResolution
            // 
            this.selectResolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.selectResolution.FormattingEnabled = true;
            this.selectResolution.Location = new System.Drawing.Point(8, 22);
            this.selectResolution.Name = "selectResolution";
            this.selectResolution.Size = new System.Drawing.Size(150, 21);
            this.selectResolution.TabIndex = 10;
            // 
            // openProperty
            // 
            this.openProperty.Location = new System.Drawing.Point(13, 257);
            this.openProperty.Name = "openProperty";
            this.openProperty.Size = new System.Drawing.Size(286, 25);
            this.openProperty.TabIndex = 37;
            this.openProperty.Text = "Properties";
            this.openProperty.UseVisualStyleBackColor = true;
            this.openProperty.Click += new System.EventHandler(this.openProperty_Click);
            // 
            // closeVideo
            // 
            this.closeVideo.Location = new System.Drawing.Point(149, 173);
            this.closeVideo.Name = "closeVideo";
            this.closeVideo.Size = new System.Drawing.Size(150, 25);
            this.closeVideo.TabIndex = 35;
            this.closeVideo.Text = "Close";
            this.closeVideo.UseVisualStyleBackColor = true;
            this.closeVideo.Click += new System.EventHandler(this.closeVideo_Click);
            // 
            // openVideo
            // 
            this.openVideo.Location = new System.Drawing.Point(149, 142);
            this.openVideo.Name = "openVideo";
            this.openVideo.Size = new System.Drawing.Size(150, 25);
            this.openVideo.TabIndex = 34;
            this.openVideo.Text = "Open";
            this.openVideo.UseVisualStyleBackColor = true;
            this.openVideo.Click += new System.EventHandler(this.openVideo_Click);
            // 
            // eloamView
            // 
            this.eloamView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.eloamView.Location = new System.Drawing.Point(0, 0);
            this.eloamView.Name = "eloamView";
            this.eloamView.Size = new System.Drawing.Size(613, 368);
            this.eloamView.TabIndex = 51;
            this.eloamView.TabStop = false;
            // 
            // eloamThumbnail
            // 
            this.eloamThumbnail.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.eloamThumbnail.Location = new System.Drawing.Point(0, 368);
            this.eloamThumbnail.Name = "eloamThumbnail";
            this.eloamThumbnail.Size = new System.Drawing.Size(613, 146);
            this.eloamThumbnail.TabIndex = 52;
            this.eloamThumbnail.TabStop = false;
            // 
            // groupBox5
            // 
            this.groupBox5.Controls.Add(this.barcode);
            this.groupBox5.Location = new System.Drawing.Point(141, 25);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(164, 52);
            this.groupBox5.TabIndex = 42;
            this.groupBox5.TabStop = false;
            // 
            // barcode
            // 
            this.barcode.AutoSize = true;
            this.barcode.Location = new System.Drawing.Point(10, 24);
            this.barcode.Name = "barcode";
            this.barcode.Size = new System.Drawing.Size(134, 17);
            this.barcode.TabIndex = 16;
            this.barcode.Text = "Barcode Recognition";
            this.barcode.UseVisualStyleBackColor = true;
            // 
            // Recorde
            // 
            this.Recorde.Location = new System.Drawing.Point(13, 142);
            this.Recorde.Name = "Recorde";
            this.Recorde.Size = new System.Drawing.Size(112, 25);
            this.Recorde.TabIndex = 53;
            this.Recorde.Text = "Start video";
            this.Recorde.UseVisualStyleBackColor = true;
            this.Recorde.Click += new System.EventHandler(this.Recorde_Click);
            // 
            // StopRecorde
            // 
            this.StopRecorde.Location = new System.Drawing.Point(13, 173);
            this.StopRecorde.Name = "StopRecorde";
            this.StopRecorde.Size = new System.Drawing.Size(112, 25);
            this.StopRecorde.TabIndex = 55;
            this.StopRecorde.Text = "Stop video";
            this.StopRecorde.UseVisualStyleBackColor = true;
            this.StopRecorde.Click += new System.EventHandler(this.StopRecorde_Click);
            // 
            // PanelControl1
            // 
            this.PanelControl1.Controls.Add(this.BtnMoreSetting);
            this.PanelControl1.Controls.Add(this.shoot);
            this.PanelControl1.Controls.Add(this.BtnNew);
            this.PanelControl1.Controls.Add(this.BtnDelete);
            this.PanelControl1.Controls.Add(this.BtnSave);
            this.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.PanelControl1.Location = new System.Drawing.Point(0, 514);
            this.PanelControl1.MaximumSize = new System.Drawing.Size(0, 45);
            this.PanelControl1.MinimumSize = new System.Drawing.Size(0, 45);
            this.PanelControl1.Name = "PanelControl1";
            this.PanelControl1.Size = new System.Drawing.Size(928, 45);
            this.PanelControl1.TabIndex = 152;
            // 
            // shoot
            // 
            this.shoot.Dock = System.Windows.Forms.DockStyle.Right;
            this.shoot.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.shoot.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("shoot.ImageOptions.SvgImage")));
            this.shoot.Location = new System.Drawing.Point(713, 2);
            this.shoot.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.shoot.Name = "shoot";
            this.shoot.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light;
            this.shoot.Size = new System.Drawing.Size(60, 41);
            this.shoot.TabIndex = 18;
            this.shoot.ToolTip = "الماسح الضوئي - سِـيلا";
            this.shoot.Click += new System.EventHandler(this.shoot_Click);
            // 
            // BtnNew
            // 
            this.BtnNew.Dock = System.Windows.Forms.DockStyle.Right;
            this.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.BtnNew.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("BtnNew.ImageOptions.SvgImage")));
            this.BtnNew.Location = new System.Drawing.Point(773, 2);
            this.BtnNew.Name = "BtnNew";
            this.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light;
            this.BtnNew.Size = new System.Drawing.Size(51, 41);
            this.BtnNew.TabIndex = 3;
            this.BtnNew.TabStop = false;
            this.BtnNew.ToolTip = "جديد (F1)";
            // 
            // BtnDelete
            // 
            this.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right;
            this.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.BtnDelete.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("BtnDelete.ImageOptions.SvgImage")));
            this.BtnDelete.Location = new System.Drawing.Point(824, 2);
            this.BtnDelete.Name = "BtnDelete";
            this.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light;
            this.BtnDelete.Size = new System.Drawing.Size(51, 41);
            this.BtnDelete.TabIndex = 2;
            this.BtnDelete.TabStop = false;
            this.BtnDelete.ToolTip = "حذف, لحذف المرفقات الضغط بالزر (Del) علي المرفق المراد";
            this.BtnDelete.Visible = false;
            // 
            // BtnSave
            // 
            this.BtnSave.Dock = System.Windows.Forms.DockStyle.Right;
            this.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.BtnSave.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("BtnSave.ImageOptions.SvgImage")));
            this.BtnSave.Location = new System.Drawing.Point(875, 2);
            this.BtnSave.Name = "BtnSave";
            this.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light;
            this.BtnSave.Size = new System.Drawing.Size(51, 41);
            this.BtnSave.TabIndex = 1;
            this.BtnSave.ToolTip = "تخزين (F10)";
            this.BtnSave.Click += new System.EventHandler(this.BtnSave_Click);
            // 
            // groupControlSetting
            // 
            this.groupControlSetting.Controls.Add(this.groupBox11);
            this.groupControlSetting.Controls.Add(this.openVideo);
            this.groupControlSetting.Controls.Add(this.StopRecorde);
            this.groupControlSetting.Controls.Add(this.closeVideo);
            this.groupControlSetting.Controls.Add(this.openProperty);
            this.groupControlSetting.Controls.Add(this.Recorde);
            this.groupControlSetting.Controls.Add(this.groupBox1);
            this.groupControlSetting.Controls.Add(this.groupBox5);
            this.groupControlSetting.Controls.Add(this.groupBox6);
            this.groupControlSetting.Controls.Add(this.groupBox8);
            this.groupControlSetting.Controls.Add(this.groupBox9);
            this.groupControlSetting.Controls.Add(this.groupBox2);
            this.groupControlSetting.Controls.Add(this.groupBox10);
            this.groupControlSetting.Controls.Add(this.groupBox13);
            this.groupControlSetting.Controls.Add(this.groupBox12);
            this.groupControlSetting.Controls.Add(this.exchangeUpDown);
            this.groupControlSetting.Controls.Add(this.turnLeft);
            this.groupControlSetting.Controls.Add(this.turnRight);
            this.groupControlSetting.Controls.Add(this.exchangeLeftRight);
            this.groupControlSetting.Dock = System.Windows.Forms.DockStyle.Right;
            this.groupControlSetting.Location = new System.Drawing.Point(613, 0);
            this.groupControlSetting.Name = "groupControlSetting";
            this.groupControlSetting.Size = new System.Drawing.Size(315, 514);
            this.groupControlSetting.TabIndex = 153;
            this.groupControlSetting.Text = "Setting";
            this.groupControlSetting.Visible = false;
            // 
            // BtnMoreSetting
            // 
            this.BtnMoreSetting.Dock = System.Windows.Forms.DockStyle.Right;
            this.BtnMoreSetting.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter;
            this.BtnMoreSetting.ImageOptions.SvgImage = ((DevExpress.Utils.Svg.SvgImage)(resources.GetObject("simpleButton1.ImageOptions.SvgImage")));
            this.BtnMoreSetting.Location = new System.Drawing.Point(653, 2);
            this.BtnMoreSetting.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.BtnMoreSetting.Name = "BtnMoreSetting";
            this.BtnMoreSetting.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light;
            this.BtnMoreSetting.Size = new System.Drawing.Size(60, 41);
            this.BtnMoreSetting.TabIndex = 19;
            this.BtnMoreSetting.ToolTip = "More Setting";
            this.BtnMoreSetting.Click += new System.EventHandler(this.BtnMoreSetting_Click);
            // 
            // FrmSilaScanner
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(928, 559);
            this.Controls.Add(this.eloamView);
            this.Controls.Add(this.eloamThumbnail);
            this.Controls.Add(this.groupControlSetting);
            this.Controls.Add(this.PanelControl1);
            this.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "FrmSilaScanner";
            this.Text = "المـاسح الضوئي - سِـيلا";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Form1_FormClosing);
            this.Load += new System.EventHandler(this.FrmSilaScanner_Load);
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox13.ResumeLayout(false);
            this.groupBox13.PerformLayout();
            this.groupBox12.ResumeLayout(false);
            this.groupBox11.ResumeLayout(false);
            this.groupBox10.ResumeLayout(false);
            this.groupBox10.PerformLayout();
            this.groupBox9.ResumeLayout(false);
            this.groupBox9.PerformLayout();
            this.groupBox8.ResumeLayout(false);
            this.groupBox8.PerformLayout();
            this.groupBox6.ResumeLayout(false);
            this.groupBox6.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.eloamView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.eloamThumbnail)).EndInit();
            this.groupBox5.ResumeLayout(false);
            this.groupBox5.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).EndInit();
            this.PanelControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupControlSetting)).EndInit();
            this.groupControlSetting.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.CheckBox autoShoot;
        private System.Windows.Forms.GroupBox groupBox13;
        private System.Windows.Forms.CheckBox removeGround;
        private System.Windows.Forms.Button exchangeUpDown;
        private System.Windows.Forms.Button turnRight;
        private System.Windows.Forms.Button exchangeLeftRight;
        private System.Windows.Forms.Button turnLeft;
        private System.Windows.Forms.GroupBox groupBox12;
        private System.Windows.Forms.ComboBox selectMode;
        private System.Windows.Forms.GroupBox groupBox11;
        private System.Windows.Forms.ComboBox selectDevice;
        private System.Windows.Forms.GroupBox groupBox10;
        private System.Windows.Forms.CheckBox compoundShoot;
        private System.Windows.Forms.GroupBox groupBox9;
        private System.Windows.Forms.TextBox edit_Timer;
        private System.Windows.Forms.CheckBox openTimer;
        private System.Windows.Forms.GroupBox groupBox8;
        private System.Windows.Forms.TextBox SavePath;
        private System.Windows.Forms.GroupBox groupBox6;
        private System.Windows.Forms.CheckBox rectify;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ComboBox selectResolution;
        private System.Windows.Forms.Button openProperty;
        private System.Windows.Forms.Button closeVideo;
        private System.Windows.Forms.Button openVideo;
        private System.Windows.Forms.PictureBox eloamView;
        private System.Windows.Forms.PictureBox eloamThumbnail;
        private System.Windows.Forms.GroupBox groupBox5;
        private System.Windows.Forms.CheckBox barcode;
        private System.Windows.Forms.Button Recorde;
        private System.Windows.Forms.Button StopRecorde;
        internal DevExpress.XtraEditors.PanelControl PanelControl1;
        internal DevExpress.XtraEditors.SimpleButton shoot;
        internal DevExpress.XtraEditors.SimpleButton BtnNew;
        internal DevExpress.XtraEditors.SimpleButton BtnDelete;
        internal DevExpress.XtraEditors.SimpleButton BtnSave;
        private DevExpress.XtraEditors.GroupControl groupControlSetting;
        internal DevExpress.XtraEditors.SimpleButton BtnMoreSetting;
    }
}
