/*
 * Edits the settings of the visible signature box: the constructor copies the caller's values into
 * the controls, and OK parses them back into the public fields, sets OK and closes. Closing with
 * Escape or Hủy leaves OK false. In that case only image and imagePath hold the constructor's
 * values, and the numeric fields stay 0. The caller should therefore read the fields only when OK
 * is true.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace EVTAROSign
{
    /// <summary>
    /// Settings of the visible signature box: page (0 = last page), horizontal position (0 left,
    /// 1 centre, 2 right), vertical position (0 top, 1 bottom), render mode (0 signer and time,
    /// 1 name beside the text, 2 image beside the text, 3 image alone), image, width and height.
    /// The values are read back from the public fields when OK is true.
    /// </summary>
    public class frmSignConfig : System.Windows.Forms.Form
    {
        /// <summary>
        /// Needed because Close on a modal form ends ShowDialog with DialogResult.Cancel, so the
        /// result cannot tell OK from Hủy.
        /// </summary>
        public bool OK = false;
        public Image image;
        public string imagePath;
        public int LeNgang;
        public int LeDoc;
        public int RenderMode;
        public int Trang;
        public int SignWidth;
        public int SignHeight;

        private System.Windows.Forms.Label lblTrang;
        private System.Windows.Forms.TextBox txtTrang;
        private System.Windows.Forms.Label lblLeNgang;
        private System.Windows.Forms.ComboBox cboLeNgang;
        private System.Windows.Forms.Label lblLeDoc;
        private System.Windows.Forms.ComboBox cboLeDoc;
        private System.Windows.Forms.Label lblRenderMode;
        private System.Windows.Forms.ComboBox cboRenderMode;
        private System.Windows.Forms.Label lblImage;
        private System.Windows.Forms.TextBox txtImagePath;
        private System.Windows.Forms.Button btnChonAnh;
        private System.Windows.Forms.Label lblWidth;
        private System.Windows.Forms.TextBox txtWidth;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.TextBox txtHeight;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnHuy;

        /// <summary>
        /// Height comes before width in this parameter list, the reverse of the fields and the
        /// controls, so callers must pass them in this order.
        /// </summary>
        public frmSignConfig(int trang, int LeNgang, int LeDoc, int renderMode, Image image, string imagePath, int SignHeight, int SignWidth)
        {
            InitializeComponent();
            this.image = image;
            this.imagePath = imagePath;
            txtTrang.Text = trang.ToString();
            // SelectedIndex must be within the items, 0 to 2 here, 0 to 1 for the vertical box and
            // 0 to 3 for the mode; a value outside them throws ArgumentOutOfRangeException.
            cboLeNgang.SelectedIndex = LeNgang;
            cboLeDoc.SelectedIndex = LeDoc;
            cboRenderMode.SelectedIndex = renderMode;
            txtImagePath.Text = imagePath;
            txtWidth.Text = SignWidth.ToString();
            txtHeight.Text = SignHeight.ToString();
        }

        #region "Windows Form Designer generated code"
        private void InitializeComponent()
        {
            this.lblTrang = new System.Windows.Forms.Label();
            this.txtTrang = new System.Windows.Forms.TextBox();
            this.lblLeNgang = new System.Windows.Forms.Label();
            this.cboLeNgang = new System.Windows.Forms.ComboBox();
            this.lblLeDoc = new System.Windows.Forms.Label();
            this.cboLeDoc = new System.Windows.Forms.ComboBox();
            this.lblRenderMode = new System.Windows.Forms.Label();
            this.cboRenderMode = new System.Windows.Forms.ComboBox();
            this.lblImage = new System.Windows.Forms.Label();
            this.txtImagePath = new System.Windows.Forms.TextBox();
            this.btnChonAnh = new System.Windows.Forms.Button();
            this.lblWidth = new System.Windows.Forms.Label();
            this.txtWidth = new System.Windows.Forms.TextBox();
            this.lblHeight = new System.Windows.Forms.Label();
            this.txtHeight = new System.Windows.Forms.TextBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnHuy = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblTrang
            // 
            this.lblTrang.AutoSize = true;
            this.lblTrang.Location = new System.Drawing.Point(12, 15);
            this.lblTrang.Name = "lblTrang";
            this.lblTrang.Text = "Trang (0 = trang cuối):";
            // 
            // txtTrang
            // 
            this.txtTrang.Location = new System.Drawing.Point(150, 12);
            this.txtTrang.Name = "txtTrang";
            this.txtTrang.Size = new System.Drawing.Size(80, 21);
            this.txtTrang.TabIndex = 0;
            // 
            // lblLeNgang
            // 
            this.lblLeNgang.AutoSize = true;
            this.lblLeNgang.Location = new System.Drawing.Point(12, 42);
            this.lblLeNgang.Name = "lblLeNgang";
            this.lblLeNgang.Text = "Vị trí ngang:";
            // 
            // cboLeNgang
            // 
            this.cboLeNgang.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLeNgang.Items.AddRange(new object[] { "Trái", "Giữa", "Phải" });
            this.cboLeNgang.Location = new System.Drawing.Point(150, 39);
            this.cboLeNgang.Name = "cboLeNgang";
            this.cboLeNgang.Size = new System.Drawing.Size(220, 21);
            this.cboLeNgang.TabIndex = 1;
            // 
            // lblLeDoc
            // 
            this.lblLeDoc.AutoSize = true;
            this.lblLeDoc.Location = new System.Drawing.Point(12, 69);
            this.lblLeDoc.Name = "lblLeDoc";
            this.lblLeDoc.Text = "Vị trí dọc:";
            // 
            // cboLeDoc
            // 
            this.cboLeDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLeDoc.Items.AddRange(new object[] { "Trên", "Dưới" });
            this.cboLeDoc.Location = new System.Drawing.Point(150, 66);
            this.cboLeDoc.Name = "cboLeDoc";
            this.cboLeDoc.Size = new System.Drawing.Size(220, 21);
            this.cboLeDoc.TabIndex = 2;
            // 
            // lblRenderMode
            // 
            this.lblRenderMode.AutoSize = true;
            this.lblRenderMode.Location = new System.Drawing.Point(12, 96);
            this.lblRenderMode.Name = "lblRenderMode";
            this.lblRenderMode.Text = "Kiểu hiển thị:";
            // 
            // cboRenderMode
            // 
            this.cboRenderMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboRenderMode.Items.AddRange(new object[] { "Người ký và thời gian ký", "Tên bên cạnh nội dung", "Ảnh bên cạnh nội dung", "Chỉ có ảnh" });
            this.cboRenderMode.Location = new System.Drawing.Point(150, 93);
            this.cboRenderMode.Name = "cboRenderMode";
            this.cboRenderMode.Size = new System.Drawing.Size(220, 21);
            this.cboRenderMode.TabIndex = 3;
            // 
            // lblImage
            // 
            this.lblImage.AutoSize = true;
            this.lblImage.Location = new System.Drawing.Point(12, 123);
            this.lblImage.Name = "lblImage";
            this.lblImage.Text = "Ảnh chữ ký:";
            // 
            // txtImagePath
            // 
            this.txtImagePath.Location = new System.Drawing.Point(150, 120);
            this.txtImagePath.Name = "txtImagePath";
            this.txtImagePath.Size = new System.Drawing.Size(184, 21);
            this.txtImagePath.TabIndex = 4;
            // 
            // btnChonAnh
            // 
            this.btnChonAnh.Location = new System.Drawing.Point(340, 118);
            this.btnChonAnh.Name = "btnChonAnh";
            this.btnChonAnh.Size = new System.Drawing.Size(30, 25);
            this.btnChonAnh.TabIndex = 5;
            this.btnChonAnh.Text = "...";
            this.btnChonAnh.UseVisualStyleBackColor = true;
            this.btnChonAnh.Click += new System.EventHandler(this.btnChonAnh_Click);
            // 
            // lblWidth
            // 
            this.lblWidth.AutoSize = true;
            this.lblWidth.Location = new System.Drawing.Point(12, 150);
            this.lblWidth.Name = "lblWidth";
            this.lblWidth.Text = "Chiều rộng:";
            // 
            // txtWidth
            // 
            this.txtWidth.Location = new System.Drawing.Point(150, 147);
            this.txtWidth.Name = "txtWidth";
            this.txtWidth.Size = new System.Drawing.Size(80, 21);
            this.txtWidth.TabIndex = 6;
            // 
            // lblHeight
            // 
            this.lblHeight.AutoSize = true;
            this.lblHeight.Location = new System.Drawing.Point(12, 177);
            this.lblHeight.Name = "lblHeight";
            this.lblHeight.Text = "Chiều cao:";
            // 
            // txtHeight
            // 
            this.txtHeight.Location = new System.Drawing.Point(150, 174);
            this.txtHeight.Name = "txtHeight";
            this.txtHeight.Size = new System.Drawing.Size(80, 21);
            this.txtHeight.TabIndex = 7;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(199, 210);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(82, 25);
            this.btnOK.TabIndex = 8;
            this.btnOK.Text = "Đồng ý";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnHuy
            // 
            this.btnHuy.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnHuy.Location = new System.Drawing.Point(288, 210);
            this.btnHuy.Name = "btnHuy";
            this.btnHuy.Size = new System.Drawing.Size(82, 25);
            this.btnHuy.TabIndex = 9;
            this.btnHuy.Text = "Hủy";
            this.btnHuy.UseVisualStyleBackColor = true;
            // 
            // frmSignConfig
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnHuy;
            this.ClientSize = new System.Drawing.Size(384, 247);
            this.Controls.Add(this.lblTrang);
            this.Controls.Add(this.txtTrang);
            this.Controls.Add(this.lblLeNgang);
            this.Controls.Add(this.cboLeNgang);
            this.Controls.Add(this.lblLeDoc);
            this.Controls.Add(this.cboLeDoc);
            this.Controls.Add(this.lblRenderMode);
            this.Controls.Add(this.cboRenderMode);
            this.Controls.Add(this.lblImage);
            this.Controls.Add(this.txtImagePath);
            this.Controls.Add(this.btnChonAnh);
            this.Controls.Add(this.lblWidth);
            this.Controls.Add(this.txtWidth);
            this.Controls.Add(this.lblHeight);
            this.Controls.Add(this.txtHeight);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnHuy);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmSignConfig";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Cấu hình chữ ký";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void btnChonAnh_Click(object sender, EventArgs e)
        {
            OpenFileDialog fd = new OpenFileDialog();
            fd.Filter = "Ảnh (*.png, *.jpg, *.bmp, *.gif)|*.png;*.jpg;*.jpeg;*.bmp;*.gif";
            // Only the path text changes here; the image is loaded in btnOK_Click, and only if the
            // path differs.
            if (fd.ShowDialog() == DialogResult.OK) txtImagePath.Text = fd.FileName;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            try
            {
                // int.Parse throws on empty or non-numeric text. The catch then shows the error
                // and leaves the form open with OK false. Fields assigned before the failing line
                // keep their new values.
                Trang = int.Parse(txtTrang.Text);
                LeNgang = cboLeNgang.SelectedIndex;
                LeDoc = cboLeDoc.SelectedIndex;
                RenderMode = cboRenderMode.SelectedIndex;
                SignWidth = int.Parse(txtWidth.Text);
                SignHeight = int.Parse(txtHeight.Text);
                // A new path loads its image; an empty or missing one leaves no image, as
                // frmEsign does when it loads the settings.
                if (txtImagePath.Text != imagePath)
                {
                    imagePath = txtImagePath.Text;
                    image = File.Exists(imagePath) ? Image.FromFile(imagePath) : null;
                }
                // OK is set before Close so that it is already true when the caller's ShowDialog
                // returns.
                OK = true;
                this.Close();
            }
            catch (Exception ex)
            {
                CyviZo.clsConvertOffice03To07.ErrorBox(ex, "Lỗi cấu hình chữ ký");
            }
        }
    }
}
