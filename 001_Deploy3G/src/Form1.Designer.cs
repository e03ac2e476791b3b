namespace Deploy3G
{
    partial class Form1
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.newToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveAsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.lblHostIP = new System.Windows.Forms.Label();
            this.cboxHostIP = new System.Windows.Forms.ComboBox();
            this.btnScan = new System.Windows.Forms.Button();
            this.ScanProgressBar = new System.Windows.Forms.ProgressBar();
            this.grpProject = new System.Windows.Forms.GroupBox();
            this.listViewProjectDevices = new System.Windows.Forms.ListView();
            this.colDeviceID = new System.Windows.Forms.ColumnHeader();
            this.colIPAddress = new System.Windows.Forms.ColumnHeader();
            this.colLadderProgram = new System.Windows.Forms.ColumnHeader();
            this.btnAddDevice = new System.Windows.Forms.Button();
            this.btnEditDevice = new System.Windows.Forms.Button();
            this.grpLadder = new System.Windows.Forms.GroupBox();
            this.lstLadderPrograms = new System.Windows.Forms.ListBox();
            this.btnImport = new System.Windows.Forms.Button();
            this.btnAssign = new System.Windows.Forms.Button();
            this.btnExport = new System.Windows.Forms.Button();
            this.grpNetwork = new System.Windows.Forms.GroupBox();
            this.listViewNetworkDevices = new System.Windows.Forms.ListView();
            this.btnDownload = new System.Windows.Forms.Button();
            this.btnSync = new System.Windows.Forms.Button();
            this.btnConfigure = new System.Windows.Forms.Button();
            this.btnProperties = new System.Windows.Forms.Button();
            this.btnProgramMode = new System.Windows.Forms.Button();
            this.btnRunMode = new System.Windows.Forms.Button();
            this.menuStrip1.SuspendLayout();
            this.grpProject.SuspendLayout();
            this.grpLadder.SuspendLayout();
            this.grpNetwork.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(760, 24);
            this.menuStrip1.TabIndex = 0;
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.newToolStripMenuItem,
            this.openToolStripMenuItem,
            this.saveToolStripMenuItem,
            this.saveAsToolStripMenuItem,
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Text = "&File";
            // 
            // newToolStripMenuItem
            // 
            this.newToolStripMenuItem.Name = "newToolStripMenuItem";
            this.newToolStripMenuItem.Text = "&New";
            this.newToolStripMenuItem.Click += new System.EventHandler(this.newToolStripMenuItem_Click);
            // 
            // openToolStripMenuItem
            // 
            this.openToolStripMenuItem.Name = "openToolStripMenuItem";
            this.openToolStripMenuItem.Text = "&Open...";
            this.openToolStripMenuItem.Click += new System.EventHandler(this.openToolStripMenuItem_Click);
            // 
            // saveToolStripMenuItem
            // 
            this.saveToolStripMenuItem.Name = "saveToolStripMenuItem";
            this.saveToolStripMenuItem.Text = "&Save";
            this.saveToolStripMenuItem.Click += new System.EventHandler(this.saveToolStripMenuItem_Click);
            // 
            // saveAsToolStripMenuItem
            // 
            this.saveAsToolStripMenuItem.Name = "saveAsToolStripMenuItem";
            this.saveAsToolStripMenuItem.Text = "Save &As...";
            this.saveAsToolStripMenuItem.Click += new System.EventHandler(this.saveAsToolStripMenuItem_Click);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Text = "E&xit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // lblHostIP
            // 
            this.lblHostIP.AutoSize = true;
            this.lblHostIP.Location = new System.Drawing.Point(12, 35);
            this.lblHostIP.Name = "lblHostIP";
            this.lblHostIP.Size = new System.Drawing.Size(45, 13);
            this.lblHostIP.TabIndex = 1;
            this.lblHostIP.Text = "Host IP:";
            // 
            // cboxHostIP
            // 
            this.cboxHostIP.FormattingEnabled = true;
            this.cboxHostIP.Location = new System.Drawing.Point(63, 31);
            this.cboxHostIP.Name = "cboxHostIP";
            this.cboxHostIP.Size = new System.Drawing.Size(150, 21);
            this.cboxHostIP.TabIndex = 2;
            this.cboxHostIP.SelectedIndexChanged += new System.EventHandler(this.cboxHostIP_SelectedIndexChanged);
            this.cboxHostIP.Validated += new System.EventHandler(this.cboxHostIP_Validated);
            // 
            // btnScan
            // 
            this.btnScan.Location = new System.Drawing.Point(222, 30);
            this.btnScan.Name = "btnScan";
            this.btnScan.Size = new System.Drawing.Size(75, 23);
            this.btnScan.TabIndex = 3;
            this.btnScan.Text = "Scan";
            this.btnScan.UseVisualStyleBackColor = true;
            this.btnScan.Click += new System.EventHandler(this.btnScan_Click);
            // 
            // ScanProgressBar
            // 
            this.ScanProgressBar.Location = new System.Drawing.Point(306, 30);
            this.ScanProgressBar.Name = "ScanProgressBar";
            this.ScanProgressBar.Size = new System.Drawing.Size(442, 23);
            this.ScanProgressBar.TabIndex = 4;
            // 
            // grpProject
            // 
            this.grpProject.Controls.Add(this.listViewProjectDevices);
            this.grpProject.Controls.Add(this.btnAddDevice);
            this.grpProject.Controls.Add(this.btnEditDevice);
            this.grpProject.Location = new System.Drawing.Point(12, 64);
            this.grpProject.Name = "grpProject";
            this.grpProject.Size = new System.Drawing.Size(440, 270);
            this.grpProject.TabIndex = 5;
            this.grpProject.TabStop = false;
            this.grpProject.Text = " Project Devices ";
            // 
            // listViewProjectDevices
            // 
            this.listViewProjectDevices.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colDeviceID,
            this.colIPAddress,
            this.colLadderProgram});
            this.listViewProjectDevices.FullRowSelect = true;
            this.listViewProjectDevices.HideSelection = false;
            this.listViewProjectDevices.Location = new System.Drawing.Point(6, 19);
            this.listViewProjectDevices.Name = "listViewProjectDevices";
            this.listViewProjectDevices.Size = new System.Drawing.Size(428, 215);
            this.listViewProjectDevices.TabIndex = 0;
            this.listViewProjectDevices.UseCompatibleStateImageBehavior = false;
            this.listViewProjectDevices.View = System.Windows.Forms.View.Details;
            // 
            // colDeviceID
            // 
            this.colDeviceID.Text = "Device ID";
            this.colDeviceID.Width = 70;
            // 
            // colIPAddress
            // 
            this.colIPAddress.Text = "IP Address";
            this.colIPAddress.Width = 120;
            // 
            // colLadderProgram
            // 
            this.colLadderProgram.Text = "Ladder Program";
            this.colLadderProgram.Width = 230;
            // 
            // btnAddDevice
            // 
            this.btnAddDevice.Location = new System.Drawing.Point(6, 240);
            this.btnAddDevice.Name = "btnAddDevice";
            this.btnAddDevice.Size = new System.Drawing.Size(100, 23);
            this.btnAddDevice.TabIndex = 1;
            this.btnAddDevice.Text = "Add Device";
            this.btnAddDevice.UseVisualStyleBackColor = true;
            this.btnAddDevice.Click += new System.EventHandler(this.btnAddDevice_Click);
            // 
            // btnEditDevice
            // 
            this.btnEditDevice.Location = new System.Drawing.Point(112, 240);
            this.btnEditDevice.Name = "btnEditDevice";
            this.btnEditDevice.Size = new System.Drawing.Size(100, 23);
            this.btnEditDevice.TabIndex = 2;
            this.btnEditDevice.Text = "Edit Device";
            this.btnEditDevice.UseVisualStyleBackColor = true;
            this.btnEditDevice.Click += new System.EventHandler(this.btnEditDevice_Click);
            // 
            // grpLadder
            // 
            this.grpLadder.Controls.Add(this.lstLadderPrograms);
            this.grpLadder.Controls.Add(this.btnImport);
            this.grpLadder.Controls.Add(this.btnAssign);
            this.grpLadder.Controls.Add(this.btnExport);
            this.grpLadder.Location = new System.Drawing.Point(12, 340);
            this.grpLadder.Name = "grpLadder";
            this.grpLadder.Size = new System.Drawing.Size(440, 170);
            this.grpLadder.TabIndex = 6;
            this.grpLadder.TabStop = false;
            this.grpLadder.Text = " Ladder Programs ";
            // 
            // lstLadderPrograms
            // 
            this.lstLadderPrograms.FormattingEnabled = true;
            this.lstLadderPrograms.Location = new System.Drawing.Point(6, 19);
            this.lstLadderPrograms.Name = "lstLadderPrograms";
            this.lstLadderPrograms.Size = new System.Drawing.Size(320, 145);
            this.lstLadderPrograms.TabIndex = 0;
            // 
            // btnImport
            // 
            this.btnImport.Location = new System.Drawing.Point(332, 19);
            this.btnImport.Name = "btnImport";
            this.btnImport.Size = new System.Drawing.Size(100, 23);
            this.btnImport.TabIndex = 1;
            this.btnImport.Text = "Import...";
            this.btnImport.UseVisualStyleBackColor = true;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // btnAssign
            // 
            this.btnAssign.Location = new System.Drawing.Point(332, 48);
            this.btnAssign.Name = "btnAssign";
            this.btnAssign.Size = new System.Drawing.Size(100, 23);
            this.btnAssign.TabIndex = 2;
            this.btnAssign.Text = "Assign";
            this.btnAssign.UseVisualStyleBackColor = true;
            this.btnAssign.Click += new System.EventHandler(this.btnAssign_Click);
            // 
            // btnExport
            // 
            this.btnExport.Location = new System.Drawing.Point(332, 77);
            this.btnExport.Name = "btnExport";
            this.btnExport.Size = new System.Drawing.Size(100, 23);
            this.btnExport.TabIndex = 3;
            this.btnExport.Text = "Export...";
            this.btnExport.UseVisualStyleBackColor = true;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // grpNetwork
            // 
            this.grpNetwork.Controls.Add(this.listViewNetworkDevices);
            this.grpNetwork.Controls.Add(this.btnDownload);
            this.grpNetwork.Controls.Add(this.btnSync);
            this.grpNetwork.Controls.Add(this.btnConfigure);
            this.grpNetwork.Controls.Add(this.btnProperties);
            this.grpNetwork.Controls.Add(this.btnProgramMode);
            this.grpNetwork.Controls.Add(this.btnRunMode);
            this.grpNetwork.Location = new System.Drawing.Point(460, 64);
            this.grpNetwork.Name = "grpNetwork";
            this.grpNetwork.Size = new System.Drawing.Size(288, 446);
            this.grpNetwork.TabIndex = 7;
            this.grpNetwork.TabStop = false;
            this.grpNetwork.Text = " Network Devices ";
            // 
            // listViewNetworkDevices
            // 
            this.listViewNetworkDevices.HideSelection = false;
            this.listViewNetworkDevices.Location = new System.Drawing.Point(6, 19);
            this.listViewNetworkDevices.Name = "listViewNetworkDevices";
            this.listViewNetworkDevices.Size = new System.Drawing.Size(276, 327);
            this.listViewNetworkDevices.TabIndex = 0;
            this.listViewNetworkDevices.UseCompatibleStateImageBehavior = false;
            // 
            // btnDownload
            // 
            this.btnDownload.Location = new System.Drawing.Point(6, 352);
            this.btnDownload.Name = "btnDownload";
            this.btnDownload.Size = new System.Drawing.Size(135, 23);
            this.btnDownload.TabIndex = 1;
            this.btnDownload.Text = "Download";
            this.btnDownload.UseVisualStyleBackColor = true;
            this.btnDownload.Click += new System.EventHandler(this.btnDownload_Click);
            // 
            // btnSync
            // 
            this.btnSync.Location = new System.Drawing.Point(147, 352);
            this.btnSync.Name = "btnSync";
            this.btnSync.Size = new System.Drawing.Size(135, 23);
            this.btnSync.TabIndex = 2;
            this.btnSync.Text = "Sync";
            this.btnSync.UseVisualStyleBackColor = true;
            this.btnSync.Click += new System.EventHandler(this.btnSync_Click);
            // 
            // btnConfigure
            // 
            this.btnConfigure.Location = new System.Drawing.Point(6, 381);
            this.btnConfigure.Name = "btnConfigure";
            this.btnConfigure.Size = new System.Drawing.Size(135, 23);
            this.btnConfigure.TabIndex = 3;
            this.btnConfigure.Text = "Configure";
            this.btnConfigure.UseVisualStyleBackColor = true;
            this.btnConfigure.Click += new System.EventHandler(this.btnConfigure_Click);
            // 
            // btnProperties
            // 
            this.btnProperties.Location = new System.Drawing.Point(147, 381);
            this.btnProperties.Name = "btnProperties";
            this.btnProperties.Size = new System.Drawing.Size(135, 23);
            this.btnProperties.TabIndex = 4;
            this.btnProperties.Text = "Properties";
            this.btnProperties.UseVisualStyleBackColor = true;
            this.btnProperties.Click += new System.EventHandler(this.btnProperties_Click);
            // 
            // btnProgramMode
            // 
            this.btnProgramMode.Location = new System.Drawing.Point(6, 410);
            this.btnProgramMode.Name = "btnProgramMode";
            this.btnProgramMode.Size = new System.Drawing.Size(135, 23);
            this.btnProgramMode.TabIndex = 5;
            this.btnProgramMode.Text = "Program Mode";
            this.btnProgramMode.UseVisualStyleBackColor = true;
            this.btnProgramMode.Click += new System.EventHandler(this.btnProgramMode_Click);
            // 
            // btnRunMode
            // 
            this.btnRunMode.Location = new System.Drawing.Point(147, 410);
            this.btnRunMode.Name = "btnRunMode";
            this.btnRunMode.Size = new System.Drawing.Size(135, 23);
            this.btnRunMode.TabIndex = 6;
            this.btnRunMode.Text = "Run Mode";
            this.btnRunMode.UseVisualStyleBackColor = true;
            this.btnRunMode.Click += new System.EventHandler(this.btnRunMode_Click);
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(760, 520);
            this.Controls.Add(this.grpNetwork);
            this.Controls.Add(this.grpLadder);
            this.Controls.Add(this.grpProject);
            this.Controls.Add(this.ScanProgressBar);
            this.Controls.Add(this.btnScan);
            this.Controls.Add(this.cboxHostIP);
            this.Controls.Add(this.lblHostIP);
            this.Controls.Add(this.menuStrip1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MainMenuStrip = this.menuStrip1;
            this.MaximizeBox = false;
            this.Name = "Form1";
            this.Text = "Deploy3G";
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.grpProject.ResumeLayout(false);
            this.grpProject.PerformLayout();
            this.grpLadder.ResumeLayout(false);
            this.grpLadder.PerformLayout();
            this.grpNetwork.ResumeLayout(false);
            this.grpNetwork.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem newToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem openToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem saveAsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.Label lblHostIP;
        private System.Windows.Forms.ComboBox cboxHostIP;
        private System.Windows.Forms.Button btnScan;
        public System.Windows.Forms.ProgressBar ScanProgressBar;
        private System.Windows.Forms.GroupBox grpProject;
        private System.Windows.Forms.ListView listViewProjectDevices;
        private System.Windows.Forms.ColumnHeader colDeviceID;
        private System.Windows.Forms.ColumnHeader colIPAddress;
        private System.Windows.Forms.ColumnHeader colLadderProgram;
        private System.Windows.Forms.Button btnAddDevice;
        private System.Windows.Forms.Button btnEditDevice;
        private System.Windows.Forms.GroupBox grpLadder;
        private System.Windows.Forms.ListBox lstLadderPrograms;
        private System.Windows.Forms.Button btnImport;
        private System.Windows.Forms.Button btnAssign;
        private System.Windows.Forms.Button btnExport;
        private System.Windows.Forms.GroupBox grpNetwork;
        private System.Windows.Forms.ListView listViewNetworkDevices;
        private System.Windows.Forms.Button btnDownload;
        private System.Windows.Forms.Button btnSync;
        private System.Windows.Forms.Button btnConfigure;
        private System.Windows.Forms.Button btnProperties;
        private System.Windows.Forms.Button btnProgramMode;
        private System.Windows.Forms.Button btnRunMode;
    }
}
