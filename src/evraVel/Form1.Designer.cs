namespace evraVel
{
	partial class Form1
	{
		// Required method for Designer support.
		private void InitializeComponent()
		{
			this.btnClose = new System.Windows.Forms.Button();
			this.btnReflash = new System.Windows.Forms.Button();
			this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.OpenFileButton = new System.Windows.Forms.Button();
			this.filenameString = new System.Windows.Forms.Label();
			this.progressBar = new System.Windows.Forms.ProgressBar();
			this.readinfo = new System.Windows.Forms.Button();
			this.rfInfo = new System.Windows.Forms.TextBox();
			this.filenameConst = new System.Windows.Forms.Label();
			this.readInfoConst = new System.Windows.Forms.Label();
			this.progressConst = new System.Windows.Forms.Label();
			this.SuspendLayout();
			this.btnClose.Location = new System.Drawing.Point(392, 160);
			this.btnClose.Name = "btnClose";
			this.btnClose.Text = "Close";
			this.btnClose.Click += new System.EventHandler(this.ButtonCancel_Click);
			this.btnReflash.Location = new System.Drawing.Point(88, 160);
			this.btnReflash.Name = "btnReflash";
			this.btnReflash.Text = "Reflash";
			this.btnReflash.Click += new System.EventHandler(this.btnReflash_Click);
			this.OpenFileButton.Location = new System.Drawing.Point(392, 12);
			this.OpenFileButton.Name = "OpenFileButton";
			this.OpenFileButton.Text = "Open File";
			this.OpenFileButton.Click += new System.EventHandler(this.OpenFileButton_Click);
			this.filenameString.Location = new System.Drawing.Point(88, 17);
			this.filenameString.Name = "filenameString";
			this.filenameString.Size = new System.Drawing.Size(296, 16);
			this.filenameString.Click += new System.EventHandler(this.filename_Click);
			this.progressBar.Location = new System.Drawing.Point(88, 124);
			this.progressBar.Name = "progressBar";
			this.progressBar.Size = new System.Drawing.Size(296, 20);
			this.progressBar.Click += new System.EventHandler(this.progressBar_Click);
			this.readinfo.Location = new System.Drawing.Point(392, 48);
			this.readinfo.Name = "readinfo";
			this.readinfo.Text = "Read Info";
			this.readinfo.Click += new System.EventHandler(this.readinfo_Click);
			this.rfInfo.Location = new System.Drawing.Point(88, 48);
			this.rfInfo.Multiline = true;
			this.rfInfo.Name = "rfInfo";
			this.rfInfo.ReadOnly = true;
			this.rfInfo.Size = new System.Drawing.Size(296, 64);
			this.rfInfo.TextChanged += new System.EventHandler(this.rfInfo_TextChanged);
			this.filenameConst.Location = new System.Drawing.Point(8, 17);
			this.filenameConst.Name = "filenameConst";
			this.filenameConst.Size = new System.Drawing.Size(72, 16);
			this.filenameConst.Text = "File:";
			this.filenameConst.Click += new System.EventHandler(this.label1_Click);
			this.readInfoConst.Location = new System.Drawing.Point(8, 51);
			this.readInfoConst.Name = "readInfoConst";
			this.readInfoConst.Size = new System.Drawing.Size(72, 16);
			this.readInfoConst.Text = "Device info:";
			this.progressConst.Location = new System.Drawing.Point(8, 126);
			this.progressConst.Name = "progressConst";
			this.progressConst.Size = new System.Drawing.Size(72, 16);
			this.progressConst.Text = "Progress:";
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(480, 196);
			this.Controls.Add(this.progressConst);
			this.Controls.Add(this.readInfoConst);
			this.Controls.Add(this.filenameConst);
			this.Controls.Add(this.rfInfo);
			this.Controls.Add(this.readinfo);
			this.Controls.Add(this.progressBar);
			this.Controls.Add(this.filenameString);
			this.Controls.Add(this.OpenFileButton);
			this.Controls.Add(this.btnReflash);
			this.Controls.Add(this.btnClose);
			this.Name = "Form1";
			this.Text = "evraVel";
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
