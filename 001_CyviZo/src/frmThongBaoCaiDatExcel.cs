/*
 * Fixed notice that no program for .xlsx or .docx is installed; its one button is both
 * AcceptButton and CancelButton, so Enter or Escape closes it.
 */
using System;
using System.Windows.Forms;

namespace ETASIgn
{
    /// <summary>
    /// Tells that no program to open Office 2007 files (.xlsx, .docx) is installed.
    /// </summary>
    public class frmThongBaoCaiDatExcel : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Label lblThongBao;
        private System.Windows.Forms.Button btnDong;

        public frmThongBaoCaiDatExcel()
        {
            InitializeComponent();
        }

        #region "Windows Form Designer generated code"
        private void InitializeComponent()
        {
            this.lblThongBao = new System.Windows.Forms.Label();
            this.btnDong = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblThongBao
            // 
            this.lblThongBao.Location = new System.Drawing.Point(12, 12);
            this.lblThongBao.Name = "lblThongBao";
            this.lblThongBao.Size = new System.Drawing.Size(420, 60);
            this.lblThongBao.TabIndex = 0;
            this.lblThongBao.Text = "Máy tính của bạn chưa cài đặt phần mềm mở tệp Office 2007 (.xlsx, .docx).\nHãy cài đặt Microsoft Office 2007 trở lên hoặc phần mềm đọc được các tệp này.";
            // 
            // btnDong
            // 
            this.btnDong.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnDong.Location = new System.Drawing.Point(357, 80);
            this.btnDong.Name = "btnDong";
            this.btnDong.Size = new System.Drawing.Size(75, 25);
            this.btnDong.TabIndex = 1;
            this.btnDong.Text = "Đó&ng";
            this.btnDong.UseVisualStyleBackColor = true;
            // 
            // frmThongBaoCaiDatExcel
            // 
            this.AcceptButton = this.btnDong;
            this.CancelButton = this.btnDong;
            this.ClientSize = new System.Drawing.Size(444, 117);
            this.Controls.Add(this.btnDong);
            this.Controls.Add(this.lblThongBao);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmThongBaoCaiDatExcel";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Thông báo";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
