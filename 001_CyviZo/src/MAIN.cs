/*
 * Main menu window for the tool, sending the user to its other dialogs. Two picture buttons open
 * the format-conversion and signing dialogs, and btChuyenDoi_Click and btKy_Click open the same
 * two dialogs. Three link labels open the update dialog, the remote-help dialog and the user
 * guide. Each picture button swaps its image and the cursor as the mouse enters and leaves it.
 * Every dialog opens modally, so this window waits until that dialog closes.
 */
namespace CyviZo
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public class MAIN : Form
    {
        private LinkLabel linkLabel1;
        private LinkLabel linkCapNhat;
        private PictureBox picChuyenDinhDang;
        private PictureBox picKy;
        private LinkLabel linkTeamView;
        /// <summary>
        /// Static, so it is shared by every instance; it is copied into the update dialog each time
        /// the update link is clicked.
        /// </summary>
        public static string LastUpdate = "01/03/2017";
        public static bool isFastView;
        private IContainer components = null;

        public MAIN()
        {
            this.InitializeComponent();
        }

        private void btChuyenDoi_Click(object sender, EventArgs e)
        {
            new frmConvertOffice03To07().ShowDialog();
        }

        private void btKy_Click(object sender, EventArgs e)
        {
            new frmEsign().ShowDialog();
        }

        private void linkCapNhat_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            ECUSToolManualUpdate.frmSYS_UpdateOnline online = new ECUSToolManualUpdate.frmSYS_UpdateOnline {
                lastUpdate = LastUpdate
            };
            online.ShowDialog();
        }

        private void MAIN_Load(object sender, EventArgs e)
        {
            // Runs once as the form loads and before it is first shown, so the title font is
            // applied before the user sees the window.
            clsConvertOffice03To07.myApp.checkFont();
            clsConvertOffice03To07.myApp.SetTitleFont(this, true);
        }

        private void picChuyenDinhDang_Click(object sender, EventArgs e)
        {
            new frmConvertOffice03To07().ShowDialog();
        }

        private void picChuyenDinhDang_MouseEnter(object sender, EventArgs e)
        {
            // The cast holds because this handler is only attached to picChuyenDinhDang; the leave
            // handler below puts back the ChuyenDinhDang1 image and the default cursor.
            this.Cursor = Cursors.Hand;
            ((PictureBox) sender).Image = ECUSTOOL.Properties.Resources.ChuyenDinhDang2;
        }

        private void picChuyenDinhDang_MouseLeave(object sender, EventArgs e)
        {
            this.Cursor = Cursors.Default;
            ((PictureBox) sender).Image = ECUSTOOL.Properties.Resources.ChuyenDinhDang1;
        }

        private void picChuyenDinhDang_MouseMove(object sender, MouseEventArgs e)
        {
        }

        private void picKy_Click(object sender, EventArgs e)
        {
            new frmEsign().ShowDialog();
        }

        private void picKy_MouseEnter(object sender, EventArgs e)
        {
            this.Cursor = Cursors.Hand;
            ((PictureBox) sender).Image = ECUSTOOL.Properties.Resources.KyVanBan2;
        }

        private void picKy_MouseLeave(object sender, EventArgs e)
        {
            this.Cursor = Cursors.Default;
            ((PictureBox) sender).Image = ECUSTOOL.Properties.Resources.KyVanBan1;
        }

        private void linkTeamView_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            new ECUSToolManualUpdate.frmUpdateTeamview().ShowDialog();
        }

        private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // The guide is looked up beside the executable, whatever the working directory, for
            // example when the tool is started from a shortcut with another start-in folder.
            string str = Application.StartupPath + @"\\HDSDECUSTOOL.doc";
            // Process.Start opens the document with whichever program Windows associates with .doc
            // files.
            Process.Start(str);
        }

        protected override void Dispose(bool disposing)
        {
            // components stays null unless the designer adds a non-visual component, so the guard
            // skips disposing a container that was never created.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// picKy starts with KyVanBan1, the same image its leave handler restores, so the button
        /// looks the same before the first hover and after it.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MAIN));
            this.linkLabel1 = new LinkLabel();
            this.linkCapNhat = new LinkLabel();
            this.picChuyenDinhDang = new PictureBox();
            this.picKy = new PictureBox();
            this.linkTeamView = new LinkLabel();
            ((ISupportInitialize) this.picChuyenDinhDang).BeginInit();
            ((ISupportInitialize) this.picKy).BeginInit();
            base.SuspendLayout();
            this.linkLabel1.AutoSize = true;
            this.linkLabel1.BackColor = Color.Transparent;
            this.linkLabel1.Location = new Point(140, 0x191);
            this.linkLabel1.Name = "linkLabel1";
            this.linkLabel1.Size = new Size(0x65, 13);
            this.linkLabel1.TabIndex = 1;
            this.linkLabel1.TabStop = true;
            this.linkLabel1.Text = "Hướng dẫn sử dụng";
            this.linkLabel1.LinkClicked += new LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);
            this.linkCapNhat.AutoSize = true;
            this.linkCapNhat.BackColor = Color.Transparent;
            this.linkCapNhat.Location = new Point(0x109, 0x191);
            this.linkCapNhat.Name = "linkCapNhat";
            this.linkCapNhat.Size = new Size(0x77, 13);
            this.linkCapNhat.TabIndex = 2;
            this.linkCapNhat.TabStop = true;
            this.linkCapNhat.Text = "Cập nhật phiên bản mới";
            this.linkCapNhat.LinkClicked += new LinkLabelLinkClickedEventHandler(this.linkCapNhat_LinkClicked);
            this.picChuyenDinhDang.Image = (Image) resources.GetObject("picChuyenDinhDang.Image");
            this.picChuyenDinhDang.Location = new Point(0x15b, 0xbf);
            this.picChuyenDinhDang.Name = "picChuyenDinhDang";
            this.picChuyenDinhDang.Size = new Size(0x125, 0x17);
            this.picChuyenDinhDang.TabIndex = 3;
            this.picChuyenDinhDang.TabStop = false;
            this.picChuyenDinhDang.MouseMove += new MouseEventHandler(this.picChuyenDinhDang_MouseMove);
            this.picChuyenDinhDang.MouseEnter += new EventHandler(this.picChuyenDinhDang_MouseEnter);
            this.picChuyenDinhDang.MouseLeave += new EventHandler(this.picChuyenDinhDang_MouseLeave);
            this.picChuyenDinhDang.Click += new EventHandler(this.picChuyenDinhDang_Click);
            this.picKy.Image = ECUSTOOL.Properties.Resources.KyVanBan1;
            this.picKy.Location = new Point(0x15b, 0xf2);
            this.picKy.Name = "picKy";
            this.picKy.Size = new Size(0x125, 0x17);
            this.picKy.TabIndex = 3;
            this.picKy.TabStop = false;
            this.picKy.MouseEnter += new EventHandler(this.picKy_MouseEnter);
            this.picKy.MouseLeave += new EventHandler(this.picKy_MouseLeave);
            this.picKy.Click += new EventHandler(this.picKy_Click);
            this.linkTeamView.AutoSize = true;
            this.linkTeamView.BackColor = Color.Transparent;
            this.linkTeamView.Location = new Point(0x198, 0x191);
            this.linkTeamView.Name = "linkTeamView";
            this.linkTeamView.Size = new Size(0x6c, 13);
            this.linkTeamView.TabIndex = 2;
            this.linkTeamView.TabStop = true;
            this.linkTeamView.Text = "Trợ giúp TeamViewer";
            this.linkTeamView.LinkClicked += new LinkLabelLinkClickedEventHandler(this.linkTeamView_LinkClicked);
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackgroundImage = (Image) resources.GetObject("$this.BackgroundImage");
            this.BackgroundImageLayout = ImageLayout.Center;
            base.ClientSize = new Size(0x2a6, 0x1b5);
            base.Controls.Add(this.picKy);
            base.Controls.Add(this.picChuyenDinhDang);
            base.Controls.Add(this.linkTeamView);
            base.Controls.Add(this.linkCapNhat);
            base.Controls.Add(this.linkLabel1);
            base.FormBorderStyle = FormBorderStyle.FixedSingle;
            base.Icon = (Icon) resources.GetObject("$this.Icon");
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "MAIN";
            base.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "ECUSTOOL";
            base.Load += new EventHandler(this.MAIN_Load);
            ((ISupportInitialize) this.picChuyenDinhDang).EndInit();
            ((ISupportInitialize) this.picKy).EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }
    }
}
