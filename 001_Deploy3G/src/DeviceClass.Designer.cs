namespace Deploy3G
{
    partial class DeviceClass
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
            this.components = new System.ComponentModel.Container();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.addMultiCheckBox = new System.Windows.Forms.CheckBox();
            this.txtBoxDeviceIPRange = new System.Windows.Forms.TextBox();
            this.lblInstruct = new System.Windows.Forms.Label();
            this.txtGateWay0 = new System.Windows.Forms.TextBox();
            this.txtSubnetMask0 = new System.Windows.Forms.TextBox();
            this.txtBoxDeviceIP0 = new System.Windows.Forms.TextBox();
            this.cbCB14 = new System.Windows.Forms.CheckBox();
            this.chkboxRemoteIO = new System.Windows.Forms.CheckBox();
            this.label15 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.txtCW15 = new System.Windows.Forms.TextBox();
            this.txtBxHostID = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.txtBxDivertRBranch = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtBxDivertLBranch = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.txtBxMergeBranch = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.txtBxDownStream = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtBxUpStream = new System.Windows.Forms.TextBox();
            this.label21 = new System.Windows.Forms.Label();
            this.label17 = new System.Windows.Forms.Label();
            this.label13 = new System.Windows.Forms.Label();
            this.label20 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.label19 = new System.Windows.Forms.Label();
            this.label10 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtGateWay1 = new System.Windows.Forms.TextBox();
            this.txtGateWay2 = new System.Windows.Forms.TextBox();
            this.txtSubnetMask1 = new System.Windows.Forms.TextBox();
            this.txtSubnetMask2 = new System.Windows.Forms.TextBox();
            this.txtGateWay3 = new System.Windows.Forms.TextBox();
            this.txtBoxDeviceIP1 = new System.Windows.Forms.TextBox();
            this.txtSubnetMask3 = new System.Windows.Forms.TextBox();
            this.txtBoxDeviceIP2 = new System.Windows.Forms.TextBox();
            this.txtBoxDeviceIP3 = new System.Windows.Forms.TextBox();
            this.toLabel = new System.Windows.Forms.Label();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.addMultiCheckBox);
            this.groupBox1.Controls.Add(this.txtBoxDeviceIPRange);
            this.groupBox1.Controls.Add(this.lblInstruct);
            this.groupBox1.Controls.Add(this.txtGateWay0);
            this.groupBox1.Controls.Add(this.txtSubnetMask0);
            this.groupBox1.Controls.Add(this.txtBoxDeviceIP0);
            this.groupBox1.Controls.Add(this.cbCB14);
            this.groupBox1.Controls.Add(this.chkboxRemoteIO);
            this.groupBox1.Controls.Add(this.label15);
            this.groupBox1.Controls.Add(this.label7);
            this.groupBox1.Controls.Add(this.label14);
            this.groupBox1.Controls.Add(this.label8);
            this.groupBox1.Controls.Add(this.txtCW15);
            this.groupBox1.Controls.Add(this.txtBxHostID);
            this.groupBox1.Controls.Add(this.label6);
            this.groupBox1.Controls.Add(this.txtBxDivertRBranch);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.txtBxDivertLBranch);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.txtBxMergeBranch);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.txtBxDownStream);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.txtBxUpStream);
            this.groupBox1.Controls.Add(this.label21);
            this.groupBox1.Controls.Add(this.label17);
            this.groupBox1.Controls.Add(this.label13);
            this.groupBox1.Controls.Add(this.label20);
            this.groupBox1.Controls.Add(this.label16);
            this.groupBox1.Controls.Add(this.label12);
            this.groupBox1.Controls.Add(this.label19);
            this.groupBox1.Controls.Add(this.label10);
            this.groupBox1.Controls.Add(this.label11);
            this.groupBox1.Controls.Add(this.label18);
            this.groupBox1.Controls.Add(this.label9);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.txtGateWay1);
            this.groupBox1.Controls.Add(this.txtGateWay2);
            this.groupBox1.Controls.Add(this.txtSubnetMask1);
            this.groupBox1.Controls.Add(this.txtSubnetMask2);
            this.groupBox1.Controls.Add(this.txtGateWay3);
            this.groupBox1.Controls.Add(this.txtBoxDeviceIP1);
            this.groupBox1.Controls.Add(this.txtSubnetMask3);
            this.groupBox1.Controls.Add(this.txtBoxDeviceIP2);
            this.groupBox1.Controls.Add(this.txtBoxDeviceIP3);
            this.groupBox1.Controls.Add(this.toLabel);
            this.groupBox1.Location = new System.Drawing.Point(12, 6);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(433, 292);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = " Device Configuration ";
            this.groupBox1.Enter += new System.EventHandler(this.groupBox1_Enter);
            // 
            // addMultiCheckBox
            // 
            this.addMultiCheckBox.AutoSize = true;
            this.addMultiCheckBox.Location = new System.Drawing.Point(313, 81);
            this.addMultiCheckBox.Name = "addMultiCheckBox";
            this.addMultiCheckBox.Size = new System.Drawing.Size(84, 17);
            this.addMultiCheckBox.TabIndex = 22;
            this.addMultiCheckBox.Text = "Add Multiple";
            this.addMultiCheckBox.UseVisualStyleBackColor = true;
            this.addMultiCheckBox.CheckedChanged += new System.EventHandler(this.addMultiCheckBox_CheckedChanged);
            // 
            // txtBoxDeviceIPRange
            // 
            this.txtBoxDeviceIPRange.Enabled = false;
            this.txtBoxDeviceIPRange.Location = new System.Drawing.Point(313, 30);
            this.txtBoxDeviceIPRange.Name = "txtBoxDeviceIPRange";
            this.txtBoxDeviceIPRange.Size = new System.Drawing.Size(35, 20);
            this.txtBoxDeviceIPRange.TabIndex = 4;
            this.txtBoxDeviceIPRange.Visible = false;
            // 
            // lblInstruct
            // 
            this.lblInstruct.AutoSize = true;
            this.lblInstruct.Location = new System.Drawing.Point(285, 30);
            this.lblInstruct.Name = "lblInstruct";
            this.lblInstruct.Size = new System.Drawing.Size(35, 13);
            this.lblInstruct.TabIndex = 18;
            this.lblInstruct.Text = "label9";
            // 
            // txtGateWay0
            // 
            this.txtGateWay0.Location = new System.Drawing.Point(245, 82);
            this.txtGateWay0.Name = "txtGateWay0";
            this.txtGateWay0.Size = new System.Drawing.Size(35, 20);
            this.txtGateWay0.TabIndex = 12;
            // 
            // txtSubnetMask0
            // 
            this.txtSubnetMask0.Location = new System.Drawing.Point(245, 56);
            this.txtSubnetMask0.Name = "txtSubnetMask0";
            this.txtSubnetMask0.Size = new System.Drawing.Size(35, 20);
            this.txtSubnetMask0.TabIndex = 8;
            // 
            // txtBoxDeviceIP0
            // 
            this.txtBoxDeviceIP0.Location = new System.Drawing.Point(245, 30);
            this.txtBoxDeviceIP0.Name = "txtBoxDeviceIP0";
            this.txtBoxDeviceIP0.Size = new System.Drawing.Size(35, 20);
            this.txtBoxDeviceIP0.TabIndex = 3;
            // 
            // cbCB14
            // 
            this.cbCB14.AutoSize = true;
            this.cbCB14.Location = new System.Drawing.Point(224, 233);
            this.cbCB14.Name = "cbCB14";
            this.cbCB14.Size = new System.Drawing.Size(15, 14);
            this.cbCB14.TabIndex = 20;
            this.cbCB14.UseVisualStyleBackColor = true;
            // 
            // chkboxRemoteIO
            // 
            this.chkboxRemoteIO.AutoSize = true;
            this.chkboxRemoteIO.Location = new System.Drawing.Point(114, 233);
            this.chkboxRemoteIO.Name = "chkboxRemoteIO";
            this.chkboxRemoteIO.Size = new System.Drawing.Size(15, 14);
            this.chkboxRemoteIO.TabIndex = 19;
            this.chkboxRemoteIO.UseVisualStyleBackColor = true;
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(183, 233);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(36, 13);
            this.label15.TabIndex = 15;
            this.label15.Text = "CB:14";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(15, 233);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(63, 13);
            this.label7.TabIndex = 15;
            this.label7.Text = "Remote I/O";
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Location = new System.Drawing.Point(265, 234);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(40, 13);
            this.label14.TabIndex = 13;
            this.label14.Text = "CW:15";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(262, 199);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(43, 13);
            this.label8.TabIndex = 13;
            this.label8.Text = "Host ID";
            // 
            // txtCW15
            // 
            this.txtCW15.Location = new System.Drawing.Point(313, 230);
            this.txtCW15.Name = "txtCW15";
            this.txtCW15.Size = new System.Drawing.Size(83, 20);
            this.txtCW15.TabIndex = 21;
            this.txtCW15.Text = "8";
            // 
            // txtBxHostID
            // 
            this.txtBxHostID.Location = new System.Drawing.Point(313, 196);
            this.txtBxHostID.Name = "txtBxHostID";
            this.txtBxHostID.Size = new System.Drawing.Size(83, 20);
            this.txtBxHostID.TabIndex = 18;
            this.txtBxHostID.Text = "None";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(205, 163);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(100, 13);
            this.label6.TabIndex = 11;
            this.label6.Text = "Divert Right Branch";
            // 
            // txtBxDivertRBranch
            // 
            this.txtBxDivertRBranch.Location = new System.Drawing.Point(313, 160);
            this.txtBxDivertRBranch.Name = "txtBxDivertRBranch";
            this.txtBxDivertRBranch.Size = new System.Drawing.Size(83, 20);
            this.txtBxDivertRBranch.TabIndex = 16;
            this.txtBxDivertRBranch.Text = "None";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(15, 163);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(93, 13);
            this.label5.TabIndex = 9;
            this.label5.Text = "Divert Left Branch";
            // 
            // txtBxDivertLBranch
            // 
            this.txtBxDivertLBranch.Location = new System.Drawing.Point(114, 160);
            this.txtBxDivertLBranch.Name = "txtBxDivertLBranch";
            this.txtBxDivertLBranch.Size = new System.Drawing.Size(83, 20);
            this.txtBxDivertLBranch.TabIndex = 15;
            this.txtBxDivertLBranch.Text = "None";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(15, 200);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(74, 13);
            this.label4.TabIndex = 7;
            this.label4.Text = "Merge Branch";
            // 
            // txtBxMergeBranch
            // 
            this.txtBxMergeBranch.Location = new System.Drawing.Point(114, 196);
            this.txtBxMergeBranch.Name = "txtBxMergeBranch";
            this.txtBxMergeBranch.Size = new System.Drawing.Size(83, 20);
            this.txtBxMergeBranch.TabIndex = 17;
            this.txtBxMergeBranch.Text = "None";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(234, 128);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(71, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Down Stream";
            // 
            // txtBxDownStream
            // 
            this.txtBxDownStream.Location = new System.Drawing.Point(313, 125);
            this.txtBxDownStream.Name = "txtBxDownStream";
            this.txtBxDownStream.Size = new System.Drawing.Size(83, 20);
            this.txtBxDownStream.TabIndex = 14;
            this.txtBxDownStream.Text = "+One";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(15, 128);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(57, 13);
            this.label2.TabIndex = 3;
            this.label2.Text = "Up Stream";
            // 
            // txtBxUpStream
            // 
            this.txtBxUpStream.Location = new System.Drawing.Point(114, 125);
            this.txtBxUpStream.Name = "txtBxUpStream";
            this.txtBxUpStream.Size = new System.Drawing.Size(83, 20);
            this.txtBxUpStream.TabIndex = 13;
            this.txtBxUpStream.Text = "-One";
            // 
            // label21
            // 
            this.label21.AutoSize = true;
            this.label21.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label21.Location = new System.Drawing.Point(231, 89);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(11, 13);
            this.label21.TabIndex = 1;
            this.label21.Text = ".";
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label17.Location = new System.Drawing.Point(231, 63);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(11, 13);
            this.label17.TabIndex = 1;
            this.label17.Text = ".";
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label13.Location = new System.Drawing.Point(231, 37);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(11, 13);
            this.label13.TabIndex = 1;
            this.label13.Text = ".";
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label20.Location = new System.Drawing.Point(181, 89);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(11, 13);
            this.label20.TabIndex = 1;
            this.label20.Text = ".";
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label16.Location = new System.Drawing.Point(181, 63);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(11, 13);
            this.label16.TabIndex = 1;
            this.label16.Text = ".";
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label12.Location = new System.Drawing.Point(181, 37);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(11, 13);
            this.label12.TabIndex = 1;
            this.label12.Text = ".";
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label19.Location = new System.Drawing.Point(130, 89);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(11, 13);
            this.label19.TabIndex = 1;
            this.label19.Text = ".";
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label10.Location = new System.Drawing.Point(130, 63);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(11, 13);
            this.label10.TabIndex = 1;
            this.label10.Text = ".";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label11.Location = new System.Drawing.Point(130, 37);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(11, 13);
            this.label11.TabIndex = 1;
            this.label11.Text = ".";
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(15, 85);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(52, 13);
            this.label18.TabIndex = 1;
            this.label18.Text = "GateWay";
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(15, 59);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(70, 13);
            this.label9.TabIndex = 1;
            this.label9.Text = "Subnet Mask";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(15, 33);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(58, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "IP Address";
            // 
            // txtGateWay1
            // 
            this.txtGateWay1.Location = new System.Drawing.Point(194, 82);
            this.txtGateWay1.Name = "txtGateWay1";
            this.txtGateWay1.Size = new System.Drawing.Size(35, 20);
            this.txtGateWay1.TabIndex = 11;
            // 
            // txtGateWay2
            // 
            this.txtGateWay2.Location = new System.Drawing.Point(144, 82);
            this.txtGateWay2.Name = "txtGateWay2";
            this.txtGateWay2.Size = new System.Drawing.Size(35, 20);
            this.txtGateWay2.TabIndex = 10;
            // 
            // txtSubnetMask1
            // 
            this.txtSubnetMask1.Location = new System.Drawing.Point(194, 56);
            this.txtSubnetMask1.Name = "txtSubnetMask1";
            this.txtSubnetMask1.Size = new System.Drawing.Size(35, 20);
            this.txtSubnetMask1.TabIndex = 7;
            // 
            // txtSubnetMask2
            // 
            this.txtSubnetMask2.Location = new System.Drawing.Point(144, 56);
            this.txtSubnetMask2.Name = "txtSubnetMask2";
            this.txtSubnetMask2.Size = new System.Drawing.Size(35, 20);
            this.txtSubnetMask2.TabIndex = 6;
            // 
            // txtGateWay3
            // 
            this.txtGateWay3.Location = new System.Drawing.Point(94, 82);
            this.txtGateWay3.Name = "txtGateWay3";
            this.txtGateWay3.Size = new System.Drawing.Size(35, 20);
            this.txtGateWay3.TabIndex = 9;
            // 
            // txtBoxDeviceIP1
            // 
            this.txtBoxDeviceIP1.Location = new System.Drawing.Point(194, 30);
            this.txtBoxDeviceIP1.Name = "txtBoxDeviceIP1";
            this.txtBoxDeviceIP1.Size = new System.Drawing.Size(35, 20);
            this.txtBoxDeviceIP1.TabIndex = 2;
            this.toolTip1.SetToolTip(this.txtBoxDeviceIP1, "0..254, or Leave Blank");
            // 
            // txtSubnetMask3
            // 
            this.txtSubnetMask3.Location = new System.Drawing.Point(94, 56);
            this.txtSubnetMask3.Name = "txtSubnetMask3";
            this.txtSubnetMask3.Size = new System.Drawing.Size(35, 20);
            this.txtSubnetMask3.TabIndex = 5;
            // 
            // txtBoxDeviceIP2
            // 
            this.txtBoxDeviceIP2.Location = new System.Drawing.Point(144, 30);
            this.txtBoxDeviceIP2.Name = "txtBoxDeviceIP2";
            this.txtBoxDeviceIP2.Size = new System.Drawing.Size(35, 20);
            this.txtBoxDeviceIP2.TabIndex = 1;
            this.toolTip1.SetToolTip(this.txtBoxDeviceIP2, "0..254, or Leave Blank");
            // 
            // txtBoxDeviceIP3
            // 
            this.txtBoxDeviceIP3.Location = new System.Drawing.Point(94, 30);
            this.txtBoxDeviceIP3.Name = "txtBoxDeviceIP3";
            this.txtBoxDeviceIP3.Size = new System.Drawing.Size(35, 20);
            this.txtBoxDeviceIP3.TabIndex = 0;
            this.toolTip1.SetToolTip(this.txtBoxDeviceIP3, "1..254, or Leave Blank");
            // 
            // toLabel
            // 
            this.toLabel.AutoSize = true;
            this.toLabel.Location = new System.Drawing.Point(286, 33);
            this.toLabel.Name = "toLabel";
            this.toLabel.Size = new System.Drawing.Size(16, 13);
            this.toLabel.TabIndex = 20;
            this.toLabel.Text = "to";
            this.toLabel.Visible = false;
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(167, 315);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(194, 23);
            this.btnSave.TabIndex = 0;
            this.btnSave.Text = "Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(370, 315);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // DeviceClass
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(457, 352);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.groupBox1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "DeviceClass";
            this.Text = "AddDevice";
            this.Load += new System.EventHandler(this.AddDevice_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtBxDivertLBranch;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtBxMergeBranch;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtBxDownStream;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtBxUpStream;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtBoxDeviceIP3;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.TextBox txtBxDivertRBranch;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.TextBox txtBxHostID;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.CheckBox chkboxRemoteIO;
        private System.Windows.Forms.TextBox txtBoxDeviceIP0;
        private System.Windows.Forms.TextBox txtBoxDeviceIP1;
        private System.Windows.Forms.TextBox txtBoxDeviceIP2;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.CheckBox cbCB14;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.TextBox txtCW15;
        private System.Windows.Forms.Label lblInstruct;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.TextBox txtGateWay0;
        private System.Windows.Forms.TextBox txtSubnetMask0;
        private System.Windows.Forms.Label label21;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.Label label20;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.Label label19;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.TextBox txtGateWay1;
        private System.Windows.Forms.TextBox txtGateWay2;
        private System.Windows.Forms.TextBox txtSubnetMask1;
        private System.Windows.Forms.TextBox txtSubnetMask2;
        private System.Windows.Forms.TextBox txtGateWay3;
        private System.Windows.Forms.TextBox txtSubnetMask3;
        private System.Windows.Forms.Label toLabel;
        private System.Windows.Forms.TextBox txtBoxDeviceIPRange;
        private System.Windows.Forms.CheckBox addMultiCheckBox;
    }
}
