/*
 * Lets the user pick an Office 2003 .xls or .doc file, proposes the 2007 output name, converts
 * with clsConvertOffice03To07.ConvertOffice and then opens the result with ViewFile. Choosing a
 * source rewrites the output box through TextChanged, so an output path picked in the save dialog
 * only holds if it is chosen after the source. Any exception from converting or viewing is caught
 * in the click handler, which restores the cursor and reports it through ErrorBox.
 */
using System;
using System.IO;
using System.Windows.Forms;

namespace CyviZo
{
    /// <summary>
    /// Converts an Office 2003 file (.xls, .doc) into the 2007 format (.xlsx, .docx) and opens the
    /// result.
    /// </summary>
    public class frmConvertOffice03To07 : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label lblFileIn;
        private System.Windows.Forms.TextBox txtFileIn;
        private System.Windows.Forms.Button btnChonFileIn;
        private System.Windows.Forms.Label lblFileOut;
        private System.Windows.Forms.TextBox txtFileOut;
        private System.Windows.Forms.Button btnChonFileOut;
        private System.Windows.Forms.Button btChuyenDoi;
        private System.Windows.Forms.Button btDong;

        public frmConvertOffice03To07()
        {
            InitializeComponent();
        }

        #region "Windows Form Designer generated code"
        private void InitializeComponent()
        {
            this.lblFileIn = new System.Windows.Forms.Label();
            this.txtFileIn = new System.Windows.Forms.TextBox();
            this.btnChonFileIn = new System.Windows.Forms.Button();
            this.lblFileOut = new System.Windows.Forms.Label();
            this.txtFileOut = new System.Windows.Forms.TextBox();
            this.btnChonFileOut = new System.Windows.Forms.Button();
            this.btChuyenDoi = new System.Windows.Forms.Button();
            this.btDong = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblFileIn
            // 
            this.lblFileIn.AutoSize = true;
            this.lblFileIn.Location = new System.Drawing.Point(12, 15);
            this.lblFileIn.Name = "lblFileIn";
            this.lblFileIn.Text = "Tệp cần chuyển (.xls, .doc):";
            // 
            // txtFileIn
            // 
            this.txtFileIn.Location = new System.Drawing.Point(12, 33);
            this.txtFileIn.Name = "txtFileIn";
            this.txtFileIn.Size = new System.Drawing.Size(400, 21);
            this.txtFileIn.TabIndex = 0;
            this.txtFileIn.TextChanged += new System.EventHandler(this.txtFileIn_TextChanged);
            // 
            // btnChonFileIn
            // 
            this.btnChonFileIn.Location = new System.Drawing.Point(418, 31);
            this.btnChonFileIn.Name = "btnChonFileIn";
            this.btnChonFileIn.Size = new System.Drawing.Size(30, 25);
            this.btnChonFileIn.TabIndex = 1;
            this.btnChonFileIn.Text = "...";
            this.btnChonFileIn.UseVisualStyleBackColor = true;
            this.btnChonFileIn.Click += new System.EventHandler(this.btnChonFileIn_Click);
            // 
            // lblFileOut
            // 
            this.lblFileOut.AutoSize = true;
            this.lblFileOut.Location = new System.Drawing.Point(12, 65);
            this.lblFileOut.Name = "lblFileOut";
            this.lblFileOut.Text = "Tệp kết quả (.xlsx, .docx):";
            // 
            // txtFileOut
            // 
            this.txtFileOut.Location = new System.Drawing.Point(12, 83);
            this.txtFileOut.Name = "txtFileOut";
            this.txtFileOut.Size = new System.Drawing.Size(400, 21);
            this.txtFileOut.TabIndex = 2;
            // 
            // btnChonFileOut
            // 
            this.btnChonFileOut.Location = new System.Drawing.Point(418, 81);
            this.btnChonFileOut.Name = "btnChonFileOut";
            this.btnChonFileOut.Size = new System.Drawing.Size(30, 25);
            this.btnChonFileOut.TabIndex = 3;
            this.btnChonFileOut.Text = "...";
            this.btnChonFileOut.UseVisualStyleBackColor = true;
            this.btnChonFileOut.Click += new System.EventHandler(this.btnChonFileOut_Click);
            // 
            // btChuyenDoi
            // 
            this.btChuyenDoi.Location = new System.Drawing.Point(262, 120);
            this.btChuyenDoi.Name = "btChuyenDoi";
            this.btChuyenDoi.Size = new System.Drawing.Size(90, 25);
            this.btChuyenDoi.TabIndex = 4;
            this.btChuyenDoi.Text = "&Chuyển đổi";
            this.btChuyenDoi.UseVisualStyleBackColor = true;
            this.btChuyenDoi.Click += new System.EventHandler(this.btChuyenDoi_Click);
            // 
            // btDong
            // 
            this.btDong.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btDong.Location = new System.Drawing.Point(358, 120);
            this.btDong.Name = "btDong";
            this.btDong.Size = new System.Drawing.Size(90, 25);
            this.btDong.TabIndex = 5;
            this.btDong.Text = "Đón&g";
            this.btDong.UseVisualStyleBackColor = true;
            // 
            // frmConvertOffice03To07
            // 
            this.CancelButton = this.btDong;
            this.ClientSize = new System.Drawing.Size(460, 157);
            this.Controls.Add(this.lblFileIn);
            this.Controls.Add(this.txtFileIn);
            this.Controls.Add(this.btnChonFileIn);
            this.Controls.Add(this.lblFileOut);
            this.Controls.Add(this.txtFileOut);
            this.Controls.Add(this.btnChonFileOut);
            this.Controls.Add(this.btChuyenDoi);
            this.Controls.Add(this.btDong);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmConvertOffice03To07";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Chuyển định dạng Office 2003 sang 2007";
            this.Load += new System.EventHandler(this.frmConvertOffice03To07_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void frmConvertOffice03To07_Load(object sender, EventArgs e)
        {
            clsConvertOffice03To07.myApp.checkFont();
            clsConvertOffice03To07.myApp.SetTitleFont(this, false);
        }

        private void btnChonFileIn_Click(object sender, EventArgs e)
        {
            OpenFileDialog fd = new OpenFileDialog();
            fd.Filter = "Office 2003 (*.xls, *.doc)|*.xls;*.doc";
            // Setting Text raises txtFileIn_TextChanged, which replaces any output path already
            // typed or chosen.
            if (fd.ShowDialog() == DialogResult.OK) txtFileIn.Text = fd.FileName;
        }

        /// <summary>
        /// The result goes beside the source with an "x" added to its extension, e.g. a.xls gives
        /// a.xlsx, until another output file is chosen.
        /// </summary>
        private void txtFileIn_TextChanged(object sender, EventArgs e)
        {
            string ext = Path.GetExtension(txtFileIn.Text).ToLower();
            // The comparison uses the lower-cased extension, so "A.XLS" passes as ".xls" and
            // ChangeExtension(A.XLS, ".xlsx") gives "A.xlsx"; any other extension, or none,
            // empties the output box.
            txtFileOut.Text = (ext == ".xls" || ext == ".doc") ? Path.ChangeExtension(txtFileIn.Text, ext + "x") : "";
        }

        private void btnChonFileOut_Click(object sender, EventArgs e)
        {
            SaveFileDialog fd = new SaveFileDialog();
            fd.Filter = "Office 2007 (*.xlsx, *.docx)|*.xlsx;*.docx";
            // Opens the dialog on the proposed output name, so accepting it as shown keeps the
            // default.
            fd.FileName = txtFileOut.Text;
            if (fd.ShowDialog() == DialogResult.OK) txtFileOut.Text = fd.FileName;
        }

        private void btChuyenDoi_Click(object sender, EventArgs e)
        {
            try
            {
                // The wait cursor covers only the conversion; it is reset before ViewFile so a
                // viewer or notice does not appear under it.
                this.Cursor = Cursors.WaitCursor;
                clsConvertOffice03To07.ConvertOffice(txtFileIn.Text, txtFileOut.Text);
                this.Cursor = Cursors.Default;
                // A missing source or another extension converts nothing; ViewFile then says the
                // file does not exist.
                clsConvertOffice03To07.ViewFile(txtFileOut.Text, "1");
            }
            catch (Exception ex)
            {
                // An exception skips the reset on the success path, so the cursor has to be
                // restored here as well.
                this.Cursor = Cursors.Default;
                clsConvertOffice03To07.ErrorBox(ex, "Lỗi chuyển đổi tệp");
            }
        }
    }
}
