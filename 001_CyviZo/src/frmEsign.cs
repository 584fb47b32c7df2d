/*
 * Runs a dialog that signs batches of .pdf, .xlsx and .docx files with a digital certificate.
 * Files are added to the to-sign DataTable from a file dialog or by drag and drop, and ThemFile
 * skips duplicates. Ky asks for a certificate once and signs each row into the save folder. Files
 * that sign are added to the signed table, and failed paths go into arrKyLoi, which the to-sign
 * grid's painting marks red. Signature-appearance settings are read from the exe's appSettings on
 * Load and written back whenever the config dialog ends with OK. The curgrv field chooses the grid
 * that menu and view actions work on, and FillSTT must follow table changes to renumber rows and
 * enable or disable the Sign button.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using EVTAROUtilC;
using ESignLibrary;
using System.Configuration;
using Microsoft.Win32;
using EVTARO.Util;
using EVTAROSign;
using System.Collections;
using ETASIgn;

namespace CyviZo
{

    public class frmEsign : System.Windows.Forms.Form
    {
        #region "Declaration"
        #region "Designer vars"
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// SignWidth, SignHeight, trang, LeNgang, LeDoc and renderMode are copied into
        /// ESignLibrary.ESign's static fields before each PDF signing. They are saved under the
        /// appSettings keys Width, Height, Trang, LeNgang, LeDoc and RenderMode, so values from the
        /// config file replace these defaults on Load.
        /// </summary>
        public int SignWidth = 300;
        public int SignHeight = 20;
        public int trang = 0;
        public int LeNgang = 0;
        public int LeDoc = 1;
        /// <summary>
        /// Signature image for PDFs; it is loaded from imagePath when the config is read, comes
        /// back from frmSignConfig, and is null when the saved path no longer exists.
        /// </summary>
        public Image image;
        public string imagePath = "";
        public int renderMode = 0;

        #endregion

        #region "Private vars"

        private System.Windows.Forms.Button btnSign;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnSelectFolder;
        private System.Windows.Forms.GroupBox grbSaveFile;
        private System.Windows.Forms.TextBox txtSavePath;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.FolderBrowserDialog fBrowserDialog;
        private bool blnSign = true;
        ArrayList arrSignedPDF = new ArrayList();
        int intSucc = 0;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.DataGridView grdFileCanKy;
        private System.Windows.Forms.DataGridView grdFileDaKy;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem mnuThemTep;
        private System.Windows.Forms.ToolStripMenuItem mnuXoaTep;
        private System.Windows.Forms.ToolStripMenuItem mnuXemTep;
        private System.Windows.Forms.ToolStripMenuItem mnuMoThuMuc;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.ToolStripMenuItem xóaToànBộDanhSáchTệpToolStripMenuItem;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.GroupBox groupBox5;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.Button btThoat;
        private System.Windows.Forms.LinkLabel linkLabel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel7;
        private string strSignKey = @"SOFTWARE\EVTARO\ETAX\ETAXVAR";
        private string strValue = "PathPrint";
        private System.Windows.Forms.Button btnSavePath;
        internal System.Windows.Forms.OpenFileDialog OpenFolder;
        private string strNetFrameKey = @"SOFTWARE\Microsoft\NET Framework Setup\NDP";
        private string strVersion = "";
        private string rtnVersion = "";
        private System.Windows.Forms.Button button3;


        public string[] strArrayPDFFile;
        private string[] strArraySignedFile;
        private string[] strArrayXMLFile;
        private string[] strFileInSignedFolder;
        private string strPdfFileName;
        private string strMarkItem;
        private string strPdfExist;
        private int intCount;
        private int i;
        private int intTotalpage;
        private int intCountXMLItem;
        private int intCurrTotalFile;
        private int intCountLNSign;
        private string strPathLoad;
        private string strGetReg;
        private string strPathSFolder;
        private bool blnIsSignedFolder;
        private byte[] sourceArray;
        private int intgrbLoadFile;
        private int intICLoad;
        /// <summary>
        /// Both tables share the schema STT, DuongDan, Ky; TableName ("FileCanKy" or "FileDaKy")
        /// decides the status text ThemFile writes and the grid FillSTT renumbers.
        /// </summary>
        DataTable fileCanKyTable;
        DataTable fileDaKyTable;
        /// <summary>
        /// Input paths that failed in the latest Ky run; it is recreated at the start of each run
        /// and matched by exact string during cell painting.
        /// </summary>
        ArrayList arrKyLoi;
        /// <summary>
        /// Certificate chosen in the first Ky run; it is kept for the life of the form, so later
        /// runs sign without asking again.
        /// </summary>
        System.Security.Cryptography.X509Certificates.X509Certificate2 Certilicate = null;
        PDFTech.PDFDocument doc;
        SaveFileDialog saveFileDialog1;
        #endregion

        #endregion

        public frmEsign()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region "Windows Form Designer generated code"
        /// <summary>
        /// Lays out three docked columns: the to-sign list on the left, the Sign button and config
        /// link in the middle, and the save folder with the signed list on the right. Both grids
        /// share one context menu and the MouseDown, Sorted, CellDoubleClick and CellMouseDown
        /// handlers, so those handlers work from sender or curgrv.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmEsign));
            this.btnSign = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnSelectFolder = new System.Windows.Forms.Button();
            this.grbSaveFile = new System.Windows.Forms.GroupBox();
            this.button3 = new System.Windows.Forms.Button();
            this.txtSavePath = new System.Windows.Forms.TextBox();
            this.btnSavePath = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.grdFileCanKy = new System.Windows.Forms.DataGridView();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuThemTep = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuXoaTep = new System.Windows.Forms.ToolStripMenuItem();
            this.xóaToànBộDanhSáchTệpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuXemTep = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuMoThuMuc = new System.Windows.Forms.ToolStripMenuItem();
            this.fBrowserDialog = new System.Windows.Forms.FolderBrowserDialog();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.button1 = new System.Windows.Forms.Button();
            this.panel3 = new System.Windows.Forms.Panel();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.btThoat = new System.Windows.Forms.Button();
            this.button2 = new System.Windows.Forms.Button();
            this.grdFileDaKy = new System.Windows.Forms.DataGridView();
            this.panel4 = new System.Windows.Forms.Panel();
            this.panel5 = new System.Windows.Forms.Panel();
            this.linkLabel1 = new System.Windows.Forms.LinkLabel();
            this.panel6 = new System.Windows.Forms.Panel();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.panel7 = new System.Windows.Forms.Panel();
            this.OpenFolder = new System.Windows.Forms.OpenFileDialog();
            this.grbSaveFile.SuspendLayout();
            this.groupBox4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdFileCanKy)).BeginInit();
            this.contextMenuStrip1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.groupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdFileDaKy)).BeginInit();
            this.panel4.SuspendLayout();
            this.panel5.SuspendLayout();
            this.panel6.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.panel7.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnSign
            // 
            this.btnSign.Enabled = false;
            this.btnSign.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSign.Image = ECUSTOOL.Properties.Resources.Signature;
            this.btnSign.Location = new System.Drawing.Point(10, 152);
            this.btnSign.Name = "btnSign";
            this.btnSign.Size = new System.Drawing.Size(80, 60);
            this.btnSign.TabIndex = 6;
            this.btnSign.Text = "&Ký";
            this.btnSign.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.toolTip1.SetToolTip(this.btnSign, "Ký toàn bộ tệp trong \"Danh sách tệp cần ký\" ");
            this.btnSign.UseVisualStyleBackColor = true;
            this.btnSign.Click += new System.EventHandler(this.btnSign_Click);
            // 
            // btnClose
            // 
            this.btnClose.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClose.Location = new System.Drawing.Point(778, 535);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(82, 26);
            this.btnClose.TabIndex = 0;
            this.btnClose.Text = "Đón&g";
            this.btnClose.UseVisualStyleBackColor = true;
            // 
            // btnSelectFolder
            // 
            this.btnSelectFolder.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.btnSelectFolder.Image = ECUSTOOL.Properties.Resources.Open_file;
            this.btnSelectFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnSelectFolder.Location = new System.Drawing.Point(6, 21);
            this.btnSelectFolder.Name = "btnSelectFolder";
            this.btnSelectFolder.Size = new System.Drawing.Size(129, 25);
            this.btnSelectFolder.TabIndex = 3;
            this.btnSelectFolder.Text = "&Thêm tệp cần ký";
            this.toolTip1.SetToolTip(this.btnSelectFolder, "Thêm tệp vào danh sách tệp cần ký");
            this.btnSelectFolder.UseVisualStyleBackColor = true;
            this.btnSelectFolder.Click += new System.EventHandler(this.btnSelectFolder_Click);
            // 
            // grbSaveFile
            // 
            this.grbSaveFile.Controls.Add(this.button3);
            this.grbSaveFile.Controls.Add(this.txtSavePath);
            this.grbSaveFile.Controls.Add(this.btnSavePath);
            this.grbSaveFile.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grbSaveFile.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.grbSaveFile.Location = new System.Drawing.Point(0, 0);
            this.grbSaveFile.Name = "grbSaveFile";
            this.grbSaveFile.Size = new System.Drawing.Size(279, 62);
            this.grbSaveFile.TabIndex = 8;
            this.grbSaveFile.TabStop = false;
            this.grbSaveFile.Text = "Thư mục lưu tệp đã ký";
            // 
            // button3
            // 
            this.button3.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.button3.Image = ECUSTOOL.Properties.Resources.Open_file;
            this.button3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.button3.Location = new System.Drawing.Point(250, 21);
            this.button3.Name = "button3";
            this.button3.Size = new System.Drawing.Size(25, 25);
            this.button3.TabIndex = 4;
            this.toolTip1.SetToolTip(this.button3, "Mở thư mục lưu tệp đã ký");
            this.button3.UseVisualStyleBackColor = true;
            this.button3.Click += new System.EventHandler(this.button3_Click);
            // 
            // txtSavePath
            // 
            this.txtSavePath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtSavePath.Location = new System.Drawing.Point(6, 23);
            this.txtSavePath.Name = "txtSavePath";
            this.txtSavePath.Size = new System.Drawing.Size(213, 21);
            this.txtSavePath.TabIndex = 11;
            // 
            // btnSavePath
            // 
            this.btnSavePath.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.btnSavePath.Image = ECUSTOOL.Properties.Resources.FolderOpen16;
            this.btnSavePath.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnSavePath.Location = new System.Drawing.Point(222, 21);
            this.btnSavePath.Name = "btnSavePath";
            this.btnSavePath.Size = new System.Drawing.Size(25, 25);
            this.btnSavePath.TabIndex = 3;
            this.toolTip1.SetToolTip(this.btnSavePath, "Chọn thư mục lưu tệp đã ký");
            this.btnSavePath.UseVisualStyleBackColor = true;
            this.btnSavePath.Click += new System.EventHandler(this.btnSavePath_Click);
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.grdFileCanKy);
            this.groupBox4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox4.Location = new System.Drawing.Point(3, 65);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(279, 316);
            this.groupBox4.TabIndex = 4;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "Danh sách tệp cần ký";
            this.toolTip1.SetToolTip(this.groupBox4, "Bấm \"Thêm tệp cần ký\" để thêm tệp vào danh sách tệp cần ký");
            // 
            // grdFileCanKy
            // 
            this.grdFileCanKy.AllowDrop = true;
            this.grdFileCanKy.AllowUserToAddRows = false;
            this.grdFileCanKy.AllowUserToDeleteRows = false;
            this.grdFileCanKy.AllowUserToResizeRows = false;
            this.grdFileCanKy.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells;
            this.grdFileCanKy.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight;
            this.grdFileCanKy.ContextMenuStrip = this.contextMenuStrip1;
            this.grdFileCanKy.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdFileCanKy.Location = new System.Drawing.Point(3, 17);
            this.grdFileCanKy.Name = "grdFileCanKy";
            this.grdFileCanKy.RowHeadersVisible = false;
            this.grdFileCanKy.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.grdFileCanKy.Size = new System.Drawing.Size(273, 296);
            this.grdFileCanKy.TabIndex = 0;
            this.grdFileCanKy.MouseDown += new System.Windows.Forms.MouseEventHandler(this.grdFileCanKy_MouseDown);
            this.grdFileCanKy.Sorted += new System.EventHandler(this.grdFileCanKy_Sorted);
            this.grdFileCanKy.Enter += new System.EventHandler(this.grdFileCanKy_Enter);
            this.grdFileCanKy.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.grdFileCanKy_CellDoubleClick);
            this.grdFileCanKy.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.grdFileCanKy_CellMouseDown);
            this.grdFileCanKy.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.grdFileCanKy_CellFormatting);
            this.grdFileCanKy.CellPainting += new System.Windows.Forms.DataGridViewCellPaintingEventHandler(this.grdFileCanKy_CellPainting);
            this.grdFileCanKy.DragEnter += new System.Windows.Forms.DragEventHandler(this.grdFileCanKy_DragEnter);
            this.grdFileCanKy.ColumnWidthChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.grdFileCanKy_ColumnWidthChanged);
            this.grdFileCanKy.KeyUp += new System.Windows.Forms.KeyEventHandler(this.grdFileCanKy_KeyUp);
            this.grdFileCanKy.DragDrop += new System.Windows.Forms.DragEventHandler(this.grdFileCanKy_DragDrop);
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuThemTep,
            this.mnuXoaTep,
            this.xóaToànBộDanhSáchTệpToolStripMenuItem,
            this.mnuXemTep,
            this.mnuMoThuMuc});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(216, 114);
            // 
            // mnuThemTep
            // 
            this.mnuThemTep.Name = "mnuThemTep";
            this.mnuThemTep.Size = new System.Drawing.Size(215, 22);
            this.mnuThemTep.Text = "Thêm tệp vào danh sách";
            this.mnuThemTep.Click += new System.EventHandler(this.thToolStripMenuItem_Click);
            // 
            // mnuXoaTep
            // 
            this.mnuXoaTep.Name = "mnuXoaTep";
            this.mnuXoaTep.Size = new System.Drawing.Size(215, 22);
            this.mnuXoaTep.Text = "Xóa tệp khỏi danh sách";
            this.mnuXoaTep.Click += new System.EventHandler(this.mnuXoaTep_Click);
            // 
            // xóaToànBộDanhSáchTệpToolStripMenuItem
            // 
            this.xóaToànBộDanhSáchTệpToolStripMenuItem.Name = "xóaToànBộDanhSáchTệpToolStripMenuItem";
            this.xóaToànBộDanhSáchTệpToolStripMenuItem.Size = new System.Drawing.Size(215, 22);
            this.xóaToànBộDanhSáchTệpToolStripMenuItem.Text = "Xóa toàn bộ danh sách tệp";
            this.xóaToànBộDanhSáchTệpToolStripMenuItem.Click += new System.EventHandler(this.xóaToànBộDanhSáchTệpToolStripMenuItem_Click);
            // 
            // mnuXemTep
            // 
            this.mnuXemTep.Name = "mnuXemTep";
            this.mnuXemTep.Size = new System.Drawing.Size(215, 22);
            this.mnuXemTep.Text = "Xem tệp";
            this.mnuXemTep.Click += new System.EventHandler(this.mnuXemTep_Click);
            // 
            // mnuMoThuMuc
            // 
            this.mnuMoThuMuc.Name = "mnuMoThuMuc";
            this.mnuMoThuMuc.Size = new System.Drawing.Size(215, 22);
            this.mnuMoThuMuc.Text = "Mở thư mục chứa tệp";
            this.mnuMoThuMuc.Click += new System.EventHandler(this.mnuMoThuMuc_Click);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.groupBox4);
            this.panel1.Controls.Add(this.panel2);
            this.panel1.Controls.Add(this.panel3);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Padding = new System.Windows.Forms.Padding(3);
            this.panel1.Size = new System.Drawing.Size(285, 415);
            this.panel1.TabIndex = 9;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.button1);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Location = new System.Drawing.Point(3, 381);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(279, 31);
            this.panel2.TabIndex = 5;
            // 
            // button1
            // 
            this.button1.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.button1.Image = ECUSTOOL.Properties.Resources.Preview;
            this.button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.button1.Location = new System.Drawing.Point(0, 3);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(125, 25);
            this.button1.TabIndex = 4;
            this.button1.Text = "&Xem tệp cần ký";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.groupBox3);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.Location = new System.Drawing.Point(3, 3);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(279, 62);
            this.panel3.TabIndex = 2;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.btnSelectFolder);
            this.groupBox3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox3.Location = new System.Drawing.Point(0, 0);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(279, 62);
            this.groupBox3.TabIndex = 7;
            this.groupBox3.TabStop = false;
            // 
            // btThoat
            // 
            this.btThoat.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.btThoat.Image = ECUSTOOL.Properties.Resources.Turn_off;
            this.btThoat.Location = new System.Drawing.Point(207, 3);
            this.btThoat.Name = "btThoat";
            this.btThoat.Size = new System.Drawing.Size(70, 25);
            this.btThoat.TabIndex = 5;
            this.btThoat.Text = "Đón&g";
            this.btThoat.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.btThoat.UseVisualStyleBackColor = true;
            this.btThoat.Click += new System.EventHandler(this.btThoat_Click);
            // 
            // button2
            // 
            this.button2.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.button2.Image = ECUSTOOL.Properties.Resources.Preview;
            this.button2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.button2.Location = new System.Drawing.Point(2, 3);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(121, 25);
            this.button2.TabIndex = 5;
            this.button2.Text = "X&em tệp đã ký";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // grdFileDaKy
            // 
            this.grdFileDaKy.AllowUserToAddRows = false;
            this.grdFileDaKy.AllowUserToDeleteRows = false;
            this.grdFileDaKy.AllowUserToResizeRows = false;
            this.grdFileDaKy.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders;
            this.grdFileDaKy.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight;
            this.grdFileDaKy.ContextMenuStrip = this.contextMenuStrip1;
            this.grdFileDaKy.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdFileDaKy.Location = new System.Drawing.Point(3, 17);
            this.grdFileDaKy.Name = "grdFileDaKy";
            this.grdFileDaKy.RowHeadersVisible = false;
            this.grdFileDaKy.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.grdFileDaKy.Size = new System.Drawing.Size(273, 296);
            this.grdFileDaKy.TabIndex = 1;
            this.grdFileDaKy.MouseDown += new System.Windows.Forms.MouseEventHandler(this.grdFileCanKy_MouseDown);
            this.grdFileDaKy.Sorted += new System.EventHandler(this.grdFileCanKy_Sorted);
            this.grdFileDaKy.Enter += new System.EventHandler(this.grdFileDaKy_Enter);
            this.grdFileDaKy.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.grdFileCanKy_CellDoubleClick);
            this.grdFileDaKy.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.grdFileCanKy_CellMouseDown);
            // 
            // panel4
            // 
            this.panel4.Controls.Add(this.grbSaveFile);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel4.Location = new System.Drawing.Point(3, 3);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(279, 62);
            this.panel4.TabIndex = 9;
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.linkLabel1);
            this.panel5.Controls.Add(this.btnSign);
            this.panel5.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel5.Location = new System.Drawing.Point(285, 0);
            this.panel5.Name = "panel5";
            this.panel5.Padding = new System.Windows.Forms.Padding(3);
            this.panel5.Size = new System.Drawing.Size(100, 415);
            this.panel5.TabIndex = 12;
            // 
            // linkLabel1
            // 
            this.linkLabel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.linkLabel1.Location = new System.Drawing.Point(4, 237);
            this.linkLabel1.Name = "linkLabel1";
            this.linkLabel1.Size = new System.Drawing.Size(92, 16);
            this.linkLabel1.TabIndex = 7;
            this.linkLabel1.TabStop = true;
            this.linkLabel1.Text = "Cấu hình chữ ký";
            this.linkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.linkLabel1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);
            // 
            // panel6
            // 
            this.panel6.Controls.Add(this.groupBox5);
            this.panel6.Controls.Add(this.panel7);
            this.panel6.Controls.Add(this.panel4);
            this.panel6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel6.Location = new System.Drawing.Point(385, 0);
            this.panel6.Name = "panel6";
            this.panel6.Padding = new System.Windows.Forms.Padding(3);
            this.panel6.Size = new System.Drawing.Size(285, 415);
            this.panel6.TabIndex = 13;
            // 
            // groupBox5
            // 
            this.groupBox5.Controls.Add(this.grdFileDaKy);
            this.groupBox5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox5.Location = new System.Drawing.Point(3, 65);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(279, 316);
            this.groupBox5.TabIndex = 11;
            this.groupBox5.TabStop = false;
            this.groupBox5.Text = "Danh sách tệp đã ký";
            // 
            // panel7
            // 
            this.panel7.Controls.Add(this.btThoat);
            this.panel7.Controls.Add(this.button2);
            this.panel7.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel7.Location = new System.Drawing.Point(3, 381);
            this.panel7.Name = "panel7";
            this.panel7.Size = new System.Drawing.Size(279, 31);
            this.panel7.TabIndex = 12;
            // 
            // OpenFolder
            // 
            this.OpenFolder.FileName = "Chọn thư mục ";
            this.OpenFolder.Multiselect = true;
            // 
            // frmEsign
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(670, 415);
            this.Controls.Add(this.panel6);
            this.Controls.Add(this.panel5);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.btnClose);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "frmEsign";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Sign";
            this.Load += new System.EventHandler(this.frmEsign_Load);
            this.grbSaveFile.ResumeLayout(false);
            this.grbSaveFile.PerformLayout();
            this.groupBox4.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdFileCanKy)).EndInit();
            this.contextMenuStrip1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdFileDaKy)).EndInit();
            this.panel4.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.panel6.ResumeLayout(false);
            this.groupBox5.ResumeLayout(false);
            this.panel7.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        public void KhoiTao()
        {
            // Columns are added by name and position; ThemFile writes row[1] and row[2], so
            // DuongDan must stay second and Ky third.
            fileCanKyTable = new DataTable("FileCanKy");
            DataColumn col1 = new DataColumn("STT");
            fileCanKyTable.Columns.Add(col1);
            col1 = new DataColumn("DuongDan");
            fileCanKyTable.Columns.Add(col1);
            col1 = new DataColumn("Ky");
            fileCanKyTable.Columns.Add(col1);
            // Clone copies only the schema, so the signed table starts empty with the same three
            // columns.
            fileDaKyTable = fileCanKyTable.Clone();
            fileDaKyTable.TableName = "FileDaKy";
            grdFileCanKy.DataSource = fileCanKyTable;
            grdFileDaKy.DataSource = fileDaKyTable;


            grdFileCanKy.Columns["STT"].ReadOnly = true;
            grdFileDaKy.Columns["STT"].ReadOnly = true;

            grdFileCanKy.Columns["DuongDan"].ReadOnly = true;
            grdFileCanKy.Columns["Ky"].ReadOnly = true;
            grdFileDaKy.Columns["DuongDan"].ReadOnly = true;
            grdFileDaKy.Columns["Ky"].ReadOnly = true;

            grdFileCanKy.Columns["DuongDan"].HeaderText = "Đường dẫn";
            grdFileCanKy.Columns["Ky"].HeaderText = "Trạng thái";
            grdFileDaKy.Columns["DuongDan"].HeaderText = "Đường dẫn";
            grdFileDaKy.Columns["Ky"].HeaderText = "Trạng thái";
            grdFileCanKy.Columns["Ky"].Width = 80;
            grdFileCanKy.Columns["DuongDan"].Width = grdFileCanKy.Width - grdFileCanKy.Columns["Ky"].Width;
            grdFileDaKy.Columns["Ky"].Width = 80;
            grdFileDaKy.Columns["DuongDan"].Width = grdFileDaKy.Width - grdFileDaKy.Columns["Ky"].Width;

            grdFileCanKy.Columns["DuongDan"].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            grdFileDaKy.Columns["DuongDan"].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            grdFileCanKy.Columns["DuongDan"].DefaultCellStyle.WrapMode = DataGridViewTriState.True;
            grdFileDaKy.Columns["DuongDan"].DefaultCellStyle.WrapMode = DataGridViewTriState.True;

            grdFileCanKy.Columns["STT"].SortMode = DataGridViewColumnSortMode.NotSortable;
            grdFileDaKy.Columns["STT"].SortMode = DataGridViewColumnSortMode.NotSortable;

            grdFileCanKy.Columns["STT"].Width = 30;
            grdFileDaKy.Columns["STT"].Width = 30;
            // This replaces the width set a few lines above, now leaving room for STT as well. For
            // a 273-pixel grid: 273 - 80 (Ky) - 30 (STT) - 3 = 160 for the path column.
            grdFileCanKy.Columns["DuongDan"].Width = grdFileCanKy.Width - grdFileCanKy.Columns["Ky"].Width - grdFileCanKy.Columns["STT"].Width - 3;
            grdFileDaKy.Columns["DuongDan"].Width = grdFileDaKy.Width - grdFileDaKy.Columns["Ky"].Width - grdFileDaKy.Columns["STT"].Width - 3;

            // The default save folder is "TepDaKy" next to the executable and is created here if
            // missing, because Ky builds output paths inside it without checking.
            txtSavePath.Text = Path.Combine(Application.StartupPath, "TepDaKy");
            if (!Directory.Exists(txtSavePath.Text)) Directory.CreateDirectory(txtSavePath.Text);

        }

        public bool Issigned(string filename)
        {
            string FullName;
            FullName = filename;
            FileInfo info = new FileInfo(FullName);
            String extension;

            extension = info.Extension;
            // The extension is compared in lower case, so "A.PDF" goes to the PDF check and
            // "B.Docx" to the Office check; any other extension counts as not signed.
            int fileType = -1;
            if (extension.ToLower() == ".pdf") fileType = 0;
            if (extension.ToLower() == ".xlsx" | extension.ToLower() == ".docx") fileType = 1;
            switch (fileType)
            {
                case 0:
                    return PDFUtil.IsSignedPdf(filename);
                case 1:
                    return ESign.isSignedExcel(filename);
                default:
                    return false;
            }
        }

        private string InstallNetframeworks()
        {
            // Reads only under HKLM. A version that is found is stored in the rtnVersion field, so
            // it stays set for later calls on this form.
            RegistryKey key = Registry.LocalMachine.OpenSubKey(strNetFrameKey);
            if (key != null)
            {
                RegistryKey netFrame = Registry.LocalMachine.OpenSubKey(strNetFrameKey + @"\v4\Client");
                if (netFrame != null) rtnVersion = netFrame.GetValue("Version").ToString();
                if (rtnVersion != null) return rtnVersion;

                netFrame = Registry.LocalMachine.OpenSubKey(strNetFrameKey + @"\v3.5");
                if (netFrame != null) rtnVersion = netFrame.GetValue("Version").ToString();
                if (rtnVersion != null) return rtnVersion;

                netFrame = Registry.LocalMachine.OpenSubKey(strNetFrameKey + @"\v3.0");
                if (netFrame != null) rtnVersion = netFrame.GetValue("Version").ToString();
                if (rtnVersion != null) return rtnVersion;

                netFrame = Registry.LocalMachine.OpenSubKey(strNetFrameKey + @"\v2.0.50727");
                if (netFrame != null) rtnVersion = netFrame.GetValue("Version").ToString();
                if (rtnVersion != null) return rtnVersion;
            }
            else
            {
                return rtnVersion;
            }

            return rtnVersion;
        }
        #region "Utility functions"

        private void btnSelectFolder_Click(object sender, System.EventArgs e)
        {
            OpenFileDialog fd = new OpenFileDialog();
            fd.Filter = @"Acrobat Files (*.pdf)|*.pdf|Open Office Files (*.xlsx,*.docx)|*.xlsx;*.docx";
            fd.Multiselect = true;
            if (fd.ShowDialog() == DialogResult.OK)
            {
                this.Cursor = Cursors.WaitCursor;
                string[] arrFile = fd.FileNames;
                string f;
                for (int i = 0; i < arrFile.Length; i++)
                {
                    f = arrFile[i];
                    ThemFile(f, fileCanKyTable);
                }
                this.Cursor = Cursors.Default;
            }
            FillSTT(fileCanKyTable);
        }

        private void ThemFile(string filePath, DataTable t)
        {
            FileInfo info = new FileInfo(filePath);
            // Only .pdf, .xlsx and .docx paths are accepted. Directories fail File.Exists, so a
            // dropped folder adds nothing.
            if (info.Extension.ToLower() == ".pdf" | info.Extension.ToLower() == ".xlsx" | info.Extension.ToLower() == ".docx")
            {
                if (System.IO.File.Exists(filePath))
                {
                    // Duplicate check through a DataTable filter expression. Single quotes are
                    // doubled so the path stays one string literal; for example O'Neil.pdf is
                    // matched as 'O''Neil.pdf'.
                    if (t.Select("DuongDan = '" + filePath.Replace("'", "''") + "'").Length == 0)
                    {
                        DataRow row = t.NewRow();
                        row[1] = filePath;
                        // The status text follows the target table: "Đã ký" for the signed list
                        // and "Chưa ký" for the to-sign list.
                        if (t.TableName == "FileDaKy")
                        {
                            row[2] = "Đã ký";
                        }
                        else
                        {
                            row[2] = "Chưa ký";
                        }
                        t.Rows.Add(row);
                    }
                    // FillSTT is always called with the to-sign table, even when a row went into
                    // the signed table. Ky renumbers the signed table itself after its loop.
                    FillSTT(fileCanKyTable);
                }
            }

        }

        private void XoaFile(string filePath, DataTable t)
        {
            // The same quote escaping as in ThemFile, so every row whose path matches exactly is
            // removed.
            DataRow[] rows = t.Select("DuongDan = '" + filePath.Replace("'", "''") + "'");
            foreach (DataRow row in rows)
            {
                row.Delete();
            }
            // AcceptChanges turns the Delete marks into real removals, so Rows.Count and the grid
            // drop the rows at once.
            t.AcceptChanges();
        }
        #endregion

        #region "Control funtions"

        private void frmEsign_Load(object sender, System.EventArgs e)
        {
            // The config must load before KhoiTao and before any signing, because the button
            // handlers and Ky read the fields it sets.
            LoadFromConfigFile();
            KhoiTao();
            clsConvertOffice03To07.myApp.checkFont();
            clsConvertOffice03To07.myApp.SetTitleFont(this, false);
            string s;
            // When tooltips can't show Unicode, the three non-empty tooltips set in the designer
            // are passed through FontUnicode2TCVN and set back.
            if (!clsConvertOffice03To07.myApp.glbIsFontUnicode_ToolTip)
            {
                s = toolTip1.GetToolTip(btnSign);
                if (s.Length > 0)
                {
                    toolTip1.SetToolTip(btnSign, clsConvertOffice03To07.myApp.FontUnicode2TCVN(s));
                }
                s = toolTip1.GetToolTip(groupBox4);
                if (s.Length > 0)
                {
                    toolTip1.SetToolTip(groupBox4, clsConvertOffice03To07.myApp.FontUnicode2TCVN(s));
                }
                s = toolTip1.GetToolTip(btnSelectFolder);
                if (s.Length > 0)
                {
                    toolTip1.SetToolTip(btnSelectFolder, clsConvertOffice03To07.myApp.FontUnicode2TCVN(s));
                }
            }
        }

        private void grdFileCanKy_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                XoaCacFileSelect(grdFileCanKy, fileCanKyTable);
            }
        }

        private void XoaCacFileSelect(DataGridView grd, DataTable t)
        {
            // Paths are collected first and removed afterwards, because deleting rows while
            // looping over SelectedRows would change that collection during the loop.
            ArrayList list = new System.Collections.ArrayList();
            for (int i = 0; i < grd.SelectedRows.Count; i++)
            {
                list.Add(grd.SelectedRows[i].Cells["DuongDan"].Value.ToString());
            }
            foreach (object item in list)
            {
                XoaFile(item.ToString(), t);
            }
            FillSTT(t);
        }

        private void btnSign_Click(object sender, System.EventArgs e)
        {
            System.Configuration.Configuration config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
            // A missing "Height" key means SaveToConfigFile has never run, so the config dialog is
            // forced once. Signing goes ahead even if that dialog is cancelled, using the current
            // field values.
            if (config.AppSettings.Settings["Height"] == null)
            {
                frmSignConfig form = new frmSignConfig(trang, LeNgang, LeDoc, renderMode, image, imagePath, SignHeight, SignWidth);
                form.ShowDialog();
                if (form.OK)
                {
                    image = form.image;
                    LeNgang = form.LeNgang;
                    LeDoc = form.LeDoc;
                    renderMode = form.RenderMode;
                    trang = form.Trang;
                    imagePath = form.imagePath;
                    SignWidth = form.SignWidth;
                    SignHeight = form.SignHeight;
                    SaveToConfigFile();

                }
                form.Dispose();
            }
            this.Cursor = Cursors.WaitCursor;
            Ky();
            this.Cursor = Cursors.Default;
        }

        void Ky()
        {
            // Failures are reset before the empty check, so even a run on an empty list clears the
            // red marks' source.
            arrKyLoi = new ArrayList();
            if (fileCanKyTable.Rows.Count == 0) return;
            string title="Danh sách chứng thư số";
            
            // F is never shown; it only carries the title through SetTitleFont so the certificate
            // picker gets the converted text back from F.Text.
            Form F= new Form();
            F.Text=title;
            clsConvertOffice03To07.myApp.checkFont();
            clsConvertOffice03To07.myApp.SetTitleFont(F,true);
            title = F.Text;
            // If the user cancels the picker, Certilicate stays null and nothing is signed. The
            // next click asks again.
            if (Certilicate == null)
            {
                Certilicate = ESignLibrary.ESign.GetCertificate(this.Handle, title, "Hãy chọn một chữ ký số:");
                if (Certilicate == null) return;
            }
            int cntOk = 0;
            int cntTotal = fileCanKyTable.Rows.Count;
            String strInputFileName = "";
            foreach (DataRow r in fileCanKyTable.Rows)
            {
                try
                {
                    strInputFileName = r["DuongDan"].ToString();
                    FileInfo info = new FileInfo(strInputFileName);
                    string strOutFileName;
                    strOutFileName = info.Name;
                    // The output keeps only the input's file name. For example, C:\a\x.pdf with
                    // save folder D:\out gives D:\out\x.pdf, so same-named inputs from different
                    // folders write to the same output path.
                    strOutFileName = txtSavePath.Text.Trim() + "\\" + strOutFileName;
                    String extension;
                    extension = info.Extension;
                    int fileType = -1;
                    if (extension.ToLower() == ".pdf") fileType = 0;
                    if (extension.ToLower() == ".xlsx" | extension.ToLower() == ".docx") fileType = 1;
                    bool ret = false;
                    switch (fileType)
                    {
                        case 0: //pdf
                            // These ESign settings are static, so they are set again for every PDF
                            // to match the current form fields.
                            ESignLibrary.ESign.signImage = image;
                            ESignLibrary.ESign.trang = trang;
                            ESignLibrary.ESign.LeDoc = LeDoc;
                            ESignLibrary.ESign.LeNgang = LeNgang;
                            ESignLibrary.ESign.signRender = renderMode;
                            ESignLibrary.ESign.signWidth = SignWidth;
                            ESignLibrary.ESign.signHeight = SignHeight;
                            ret = ESignLibrary.ESign.ETAXSign(Certilicate, strInputFileName, strOutFileName);
                            if (!ret)
                            {
                                FileInfo test = new FileInfo(strInputFileName);
                                string dirtest = test.DirectoryName;
                                if (dirtest.EndsWith("\\"))
                                {
                                    dirtest = dirtest.Replace("\\", "");
                                }
                                // When direct signing fails, a copy path is built next to the
                                // input. For example, D:\docs\bill.pdf gives
                                // D:\docs\bill-copy.pdf.
                                string p = dirtest + "\\" + test.Name.Replace(test.Extension, "")+"-copy.pdf";

                                try
                                {
                                    PDFTech.PDFDocument.License = "YOUR-PDFTECH-LICENSE-KEY";
                                    // A new document at the copy path has its current page
                                    // deleted, then the input is loaded into it and saved there.
                                    // That copy is what gets signed next.
                                    doc = new PDFTech.PDFDocument(p);
                                    doc.Pages.Delete(doc.CurrentPage);
                                    doc.LoadPdf(strInputFileName, "");
                                }
                                catch (Exception ex)
                                {
                                    // A load failure here counts this file as failed; the later
                                    // rows are still signed, then renumbered and summed up.
                                    MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    if (doc != null) doc.Abort();
                                    break;
                                }

                                if (!doc.Save())
                                {
                                    MessageBox.Show(doc.Error, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                                // The copy is signed into the same output path as a direct signing
                                // would use, then deleted whatever the result.
                                ret = ESignLibrary.ESign.ETAXSign(Certilicate, p, strOutFileName);
                                System.IO.File.Delete(p);
                            }
                            break;
                        case 1://office
                            // .xlsx and .docx inputs are both copied to one fixed temp file in the
                            // startup folder and signed in place there. The signed file is copied
                            // to the output only on success, and the temp file is removed in
                            // either case.
                            File.Delete(Application.StartupPath + "\\tempx.xlsx");
                            File.Copy(strInputFileName, Application.StartupPath + "\\tempx.xlsx",true);
                            ret = ESignLibrary.ESign.SignOfficeDocument(Application.StartupPath + "\\tempx.xlsx",Certilicate);
                            if (ret)
                            {
                                File.Copy(Application.StartupPath + "\\tempx.xlsx", strOutFileName,true);
                            }
                            File.Delete(Application.StartupPath + "\\tempx.xlsx");
                            break;
                    }
                    if (ret)
                    {
                        // A success is listed in the signed table, whose duplicate check keeps one
                        // row per output path, while cntOk still counts every success.
                        ThemFile(strOutFileName, fileDaKyTable);
                        cntOk++;
                    }
                    else
                    {
                        // Only failures reported through ret are recorded. An exception goes to
                        // the catch below, so that file is neither counted nor marked red.
                        arrKyLoi.Add(strInputFileName);
                    }
                }
                catch (Exception ex)
                {
                    clsConvertOffice03To07.ErrorBox(ex, "Lỗi ký tệp");
                }
            }
            FillSTT(fileDaKyTable);
            // cntTotal is the row count taken before the loop, so the message reads successes out
            // of every listed file, failed and thrown ones included.
            clsConvertOffice03To07.MsgBox(string.Format("Ký thành công: {0} tệp\ntrên tổng số: {1} tệp cần ký!", cntOk, cntTotal));
        }

        private void btnSavePath_Click(object sender, System.EventArgs e)
        {
            FolderBrowserDialog folderdlg = new FolderBrowserDialog();
            folderdlg.RootFolder = Environment.SpecialFolder.Desktop;
            if (folderdlg.ShowDialog() == DialogResult.OK)
            {
                // Only the text box changes; the chosen folder already exists, and Ky reads the
                // trimmed text at signing time.
                txtSavePath.Text = folderdlg.SelectedPath;
            }
        }

        private void grdFileCanKy_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0)
            {
                XemNoiDungTep();
            }
        }

        private void thToolStripMenuItem_Click(object sender, EventArgs e)
        {
            btnSelectFolder_Click(null, null);
        }

        private void grdFileCanKy_Enter(object sender, EventArgs e)
        {
            // Entering the to-sign grid makes it the menu target and re-enables the four items
            // that entering the signed grid may have turned off.
            curgrv = grdFileCanKy;
            mnuMoThuMuc.Enabled = mnuXoaTep.Enabled = mnuThemTep.Enabled = mnuXemTep.Enabled = true;
        }

        private void grdFileDaKy_Enter(object sender, EventArgs e)
        {
            curgrv = grdFileDaKy;
            // The signed list can't be added to or have rows removed from the menu. Viewing,
            // opening the folder and clearing the whole list stay as they were.
            mnuThemTep.Enabled = mnuXoaTep.Enabled = false;
        }

        private void mnuXoaTep_Click(object sender, EventArgs e)
        {
            // Always removes from the to-sign grid, whatever curgrv points to.
            XoaCacFileSelect(grdFileCanKy, fileCanKyTable);
        }

        private void mnuXemTep_Click(object sender, EventArgs e)
        {
            XemNoiDungTep();
        }

        void XemNoiDungTep()
        {
            try
            {
                // Only the first selected row is opened, and nothing happens when no grid has been
                // chosen or nothing is selected.
                if (curgrv == null) return;
                if (curgrv.SelectedRows.Count == 0) return;
                string filePath = curgrv.SelectedRows[0].Cells["DuongDan"].Value.ToString();
                FileInfo info = new FileInfo(filePath);
                if (info.Extension.ToLower() == ".pdf" | info.Extension.ToLower() == ".xlsx" | info.Extension.ToLower() == ".docx" | info.Extension.ToLower() == ".pptx")
                {
                    Microsoft.Win32.RegistryKey keyClasses = Microsoft.Win32.Registry.ClassesRoot;

                    // A subkey under HKEY_CLASSES_ROOT for the extension is taken to mean an
                    // association exists. Process.Start then opens the file with the registered
                    // application.
                    Microsoft.Win32.RegistryKey extKey = keyClasses.OpenSubKey(info.Extension);
                    if (extKey != null)
                    {
                        System.Diagnostics.Process.Start(filePath);
                    }
                    else
                    {
                        if (info.Extension.ToLower() == ".pdf")
                        {
                            clsConvertOffice03To07.MsgBox("Máy tính của bạn chưa cài đặt phần mềm đọc tệp pdf!");
                        }
                        else
                        {
                            frmThongBaoCaiDatExcel F = new frmThongBaoCaiDatExcel();
                             F.ShowDialog();
                        }
                    }
                }
                else
                {
                    clsConvertOffice03To07.MsgBox("Chương trình chỉ làm việc với các dạng dữ liệu: .pdf, .xlsx, .docx, .pptx!");
                }
            }
            catch (Exception ex)
            {
                clsConvertOffice03To07.ErrorBox(ex, "Lỗi xem tệp");
            }
        }

        private void textBox1_DragEnter(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(DataFormats.Text))
                e.Effect = DragDropEffects.Move;
        }

        private void textBox1_DragDrop(object sender, DragEventArgs e)
        {
        }

        private void grdFileCanKy_DragDrop(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                // Each dropped path goes through ThemFile, so unsupported types, folders and
                // duplicates are skipped one by one.
                string[] data = (string[])e.Data.GetData(DataFormats.FileDrop);
                foreach (string f in data)
                {
                    ThemFile(f, fileCanKyTable);
                }
            }
        }

        private void grdFileCanKy_DragEnter(object sender, DragEventArgs e)
        {
            // Only file drops are accepted; anything else shows the no-drop cursor.
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
                e.Effect = DragDropEffects.Move;
            else e.Effect = DragDropEffects.None;
        }

        private void grdFileCanKy_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {

        }

        private void grdFileCanKy_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            DataGridView grv = (DataGridView)sender;
            // Index 0 is STT. When FillSTT's AutoResizeColumn widens it, the path column shrinks
            // to fill what is left: grid width - Ky - STT - 5.
            if (e.Column.Index == 0)
            {
                grv.Columns["DuongDan"].Width = grv.Width - grv.Columns["Ky"].Width - grv.Columns["STT"].Width - 5;
            }
        }

        private void grdFileCanKy_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            DataGridView grv = (DataGridView)sender;
            if (e.RowIndex >= 0)
            {
                // Yellow is applied only when the Ky text is exactly "True"; the statuses ThemFile
                // writes are other strings.
                if (grv.Rows[e.RowIndex].Cells["Ky"].Value.ToString() == "True")
                {
                    grv.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Yellow;
                }
                else
                {

                }
                // Failures are matched by exact path string. Painting writes "Ký lỗi" into the
                // bound cell once, so the status lasts in the table without repainting the row
                // again, and the colour set on the row style stays as well.
                if (arrKyLoi != null)
                {
                    if (arrKyLoi.Count > 0)
                    {
                        if (arrKyLoi.Contains(grv.Rows[e.RowIndex].Cells["DuongDan"].Value.ToString()))
                        {
                            grv.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Red;
                            if (grv.Rows[e.RowIndex].Cells["Ky"].Value.ToString() != "Ký lỗi") grv.Rows[e.RowIndex].Cells["Ky"].Value = "Ký lỗi";
                        }

                    }
                }
            }
        }

        void FillSTT(DataTable t)
        {
            int cnt = t.Rows.Count;
            // The Sign button follows the to-sign table whichever table is being renumbered, so it
            // turns off as soon as that list is emptied.
            btnSign.Enabled = fileCanKyTable.Rows.Count > 0;
            DataGridView grid = null;
            if (t.TableName == "FileCanKy")
            {
                grid = grdFileCanKy;
                groupBox4.Text = string.Format("Danh sách tệp cần ký:{0}", cnt);
            }
            else
            {
                grid = grdFileDaKy;
                groupBox5.Text = string.Format("Danh sách tệp đã ký:{0}", cnt);
            }
            // Numbers follow the grid's display order, so after a sort STT reads 1..n from top to
            // bottom. Writing to a bound cell also stores the value in the DataTable row.
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                grid.Rows[i].Cells["STT"].Value = i + 1;
            }
            // Resizing STT to fit can raise ColumnWidthChanged, which refits the path column.
            grid.AutoResizeColumn(0);
        }

        private void mnuMoThuMuc_Click(object sender, EventArgs e)
        {
            try
            {
                if (curgrv == null) return;
                if (curgrv.SelectedRows.Count == 0) return;

                string filePath = curgrv.SelectedRows[0].Cells["DuongDan"].Value.ToString();
                FileInfo info = new FileInfo(filePath);
                System.Diagnostics.Process.Start(info.Directory.FullName);

            }
            catch (Exception ex)
            {
                clsConvertOffice03To07.ErrorBox(ex, "Lỗi mở thư mục");
            }
        }

        private void xóaToànBộDanhSáchTệpToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Clears whichever grid was last entered or clicked, including the signed list, and
            // then refreshes its count and the Sign button.
            if (curgrv == null) return;

            (curgrv.DataSource as System.Data.DataTable).Clear();
            FillSTT(curgrv.DataSource as System.Data.DataTable);
        }

        private void grdFileCanKy_Sorted(object sender, EventArgs e)
        {
            // Uses curgrv rather than sender. The MouseDown handler sets curgrv to the clicked
            // grid before a header click sorts it.
            FillSTT(curgrv.DataSource as System.Data.DataTable);
        }

        private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Same dialog as on first signing, but opened on demand. The fields and the config
            // file are updated only when the dialog reports OK.
            frmSignConfig form = new frmSignConfig(trang, LeNgang, LeDoc, renderMode, image, imagePath, SignHeight, SignWidth);
            form.ShowDialog();
            if (form.OK)
            {
                image = form.image;
                LeNgang = form.LeNgang;
                LeDoc = form.LeDoc;
                renderMode = form.RenderMode;
                trang = form.Trang;
                imagePath = form.imagePath;
                SignWidth = form.SignWidth;
                SignHeight = form.SignHeight;
                SaveToConfigFile();
            }
            form.Dispose();
        }

        private void SaveToConfigFile()
        {
            System.Configuration.Configuration config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
            // Each of the seven keys is added if absent and otherwise overwritten. Only the image
            // path is saved; the image itself is reloaded from it on the next Load.
            if (config.AppSettings.Settings["Height"] == null)
                config.AppSettings.Settings.Add("Height", SignHeight.ToString());
            else
                config.AppSettings.Settings["Height"].Value = SignHeight.ToString();

            if (config.AppSettings.Settings["Width"] == null)
                config.AppSettings.Settings.Add("Width", SignWidth.ToString());
            else
                config.AppSettings.Settings["Width"].Value = SignWidth.ToString();

            if (config.AppSettings.Settings["LeNgang"] == null)
                config.AppSettings.Settings.Add("LeNgang", LeNgang.ToString());
            else
                config.AppSettings.Settings["LeNgang"].Value = LeNgang.ToString();

            if (config.AppSettings.Settings["LeDoc"] == null)
                config.AppSettings.Settings.Add("LeDoc", LeDoc.ToString());
            else
                config.AppSettings.Settings["LeDoc"].Value = LeDoc.ToString();

            if (config.AppSettings.Settings["RenderMode"] == null)
                config.AppSettings.Settings.Add("RenderMode", renderMode.ToString());
            else
                config.AppSettings.Settings["RenderMode"].Value = renderMode.ToString();

            if (config.AppSettings.Settings["Trang"] == null)
                config.AppSettings.Settings.Add("Trang", trang.ToString());
            else
                config.AppSettings.Settings["Trang"].Value = trang.ToString();

            if (config.AppSettings.Settings["ImagePath"] == null)
                config.AppSettings.Settings.Add("ImagePath", imagePath.ToString());
            else
                config.AppSettings.Settings["ImagePath"].Value = imagePath.ToString();

            // Full mode writes every appSettings entry back to the exe's config file.
            config.Save(ConfigurationSaveMode.Full);
            // Refreshing the section makes later ConfigurationManager.AppSettings reads see the
            // new values instead of a cached copy.
            ConfigurationManager.RefreshSection("appSettings");
        }

        private void LoadFromConfigFile()
        {
            try
            {
                System.Configuration.Configuration config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                // Keys are read in a fixed order and int.Parse throws on non-numeric text. If
                // Width holds "abc", Height is kept, the error box is shown, and Width and every
                // key after it keep their current values.
                if (config.AppSettings.Settings["Height"] != null)
                    SignHeight = int.Parse(config.AppSettings.Settings["Height"].Value);

                if (config.AppSettings.Settings["Width"] != null)
                    SignWidth = int.Parse(config.AppSettings.Settings["Width"].Value);

                if (config.AppSettings.Settings["LeNgang"] != null)
                    LeNgang = int.Parse(config.AppSettings.Settings["LeNgang"].Value);

                if (config.AppSettings.Settings["LeDoc"] != null)
                    LeDoc = int.Parse(config.AppSettings.Settings["LeDoc"].Value);

                if (config.AppSettings.Settings["RenderMode"] != null)
                    renderMode = int.Parse(config.AppSettings.Settings["RenderMode"].Value);

                if (config.AppSettings.Settings["Trang"] != null)
                    trang = int.Parse(config.AppSettings.Settings["Trang"].Value);

                if (config.AppSettings.Settings["ImagePath"] != null)
                {
                    imagePath = config.AppSettings.Settings["ImagePath"].Value;
                    // A saved path that no longer exists clears the image, so PDFs are then signed
                    // with a null signImage.
                    if (System.IO.File.Exists(imagePath))
                        image = Image.FromFile(imagePath);
                    else
                    {
                        image = null;
                    }
                }
            }
            catch (Exception e)
            {
                clsConvertOffice03To07.ErrorBox(e, "Lỗi tệp config");
            }
        }
        #endregion
        private void button1_Click(object sender, EventArgs e)
        {
            grdFileCanKy.Focus();
            // curgrv is set directly because Focus alone may not raise Enter when the grid already
            // had focus, and XemNoiDungTep reads curgrv.
            curgrv = grdFileCanKy;
            XemNoiDungTep();
        }

        private void button2_Click(object sender, EventArgs e)
        {
            grdFileDaKy.Focus();
            curgrv = grdFileDaKy;
            XemNoiDungTep();
        }
        private void btThoat_Click(object sender, EventArgs e)
        {
            this.Close();
        }


        private void SetColorForGridRow(DataGridView grv)
        {
        }
        /// <summary>
        /// Grid that the context menu, view buttons and Sorted handler work on. It stays null until
        /// a grid is entered or clicked, and those handlers return early or do nothing while it is
        /// null.
        /// </summary>
        DataGridView curgrv = null;

        private void grdFileCanKy_MouseDown(object sender, MouseEventArgs e)
        {
            DataGridView dgv = (DataGridView)sender;
            dgv.Focus();
            curgrv = dgv;
        }

        private void grdFileCanKy_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            DataGridView dgv = (DataGridView)sender;
            dgv.Focus();
            curgrv = dgv;
            if (e.RowIndex < 0) return;
            // With several rows selected, the selection is kept so a right click can remove them
            // all. Otherwise the clicked row becomes the only selection, so a right click acts on
            // the row under the pointer.
            if (dgv.SelectedRows.Count > 1)
            {
                
            }
            else
            {
                if (dgv.SelectedRows.Count == 1) dgv.SelectedRows[0].Selected = false;
                dgv.Rows[e.RowIndex].Selected = true;
            }
            
        }

        private void button3_Click(object sender, EventArgs e)
        {
            // Opens the current save-folder text in the shell.
            System.Diagnostics.Process.Start(txtSavePath.Text);
        }
    }
}
