/*
 * Shows one device's properties in a window, lights eight input and eight output indicators from
 * live status, and lets the user force each output on or off over UDP. Load fills the properties
 * text and hides the force controls unless the firmware version parses to 6.29 or more. It then
 * binds a UDP socket and starts a 250 ms timer. Each tick sends the current two-byte force mask
 * through the network object shared from Form1 and asks for status. The checkbox handlers only
 * rebuild that mask, and closing sends an all-zero mask once.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Net.Sockets;
using System.Globalization;

namespace Deploy3G
{
    public class DevicePropertiesForm : Form
    {
        /// <summary>
        /// Byte 0 has bit i set for every output i+1 that is forced either way, and byte 1 has bit
        /// i set only when that output is forced on. For example, output 1 forced on and output 3
        /// forced off gives [0x05, 0x01].
        /// </summary>
        private byte[] forceOutputData = new byte[2];

        private NetworkInterface nwkInstance;
        public string ID;

        List<PictureBox> outputLEDList;
        List<PictureBox> inputLEDList;

        DeviceLocation deviceLocation;
        DeviceConfiguration config;

        /// <summary>
        /// Created and bound in Load, then used for every force, status and reset call, so none of
        /// those can run before Load.
        /// </summary>
        Socket socket;

        /// <summary>
        /// Stays 0 when the version string is empty or fails to convert, and 0 keeps the force
        /// controls hidden.
        /// </summary>
        float firmwareVersion;

        public DevicePropertiesForm(DeviceLocation deviceLocation, DeviceConfiguration configuration)
        {
            InitializeComponent();

            outputLEDList = new List<PictureBox>();
            inputLEDList = new List<PictureBox>();
            config = configuration;
            this.deviceLocation = deviceLocation;

            this.ID = config.DeviceID;
            this.Text = "Device: " + config.DeviceID + " Status";

            nwkInstance = Form1.nwkInstance;

            // List index i holds the controls named with number i+1, so it lines up with bit i of
            // the status bytes. The lookups go by the designer Name strings, so a renamed control
            // leaves a null entry here.
            for (int i = 1; i <= 8; i++)
            {
                outputLEDList.Add((PictureBox)(deviceStatusGroup.Controls["outputLEDImg" + i.ToString()]));
                inputLEDList.Add((PictureBox)(deviceStatusGroup.Controls["inputLEDImg" + i.ToString()]));
            }

            forceOutputData[0] = 0;
            forceOutputData[1] = 0;
        }

        private void ForceOutputForm_Load(object sender, EventArgs e)
		{
            string ipList = String.Empty;
            string firmVersion = String.Empty;

            if (!String.IsNullOrEmpty(deviceLocation.firmwareVersion))
            {
                try
                {
                    firmVersion = deviceLocation.firmwareVersion;
                    // The invariant culture makes "6.29" parse the same whatever the local decimal
                    // separator is. A string that does not convert throws, the empty catch
                    // swallows it, and the value stays 0.
                    firmwareVersion = Convert.ToSingle(deviceLocation.firmwareVersion, CultureInfo.InvariantCulture);
                }
                catch { }
            }
            else
                firmVersion = "<Not Found>";

            propertiesLabel.Text = "Device No: " + config.DeviceID +
                                   "\nRemoteIO: " + config.NetworkIO +
                                   "\n" + ipList +
                                   "\nFirmware ver: " + firmVersion +
                                   "\nChecksum: " + deviceLocation.checkSum;

            // The version is compared as a float, so "6.3" (6.3) passes and "6.28" hides the
            // controls.
            if (firmwareVersion < 6.29f || String.IsNullOrEmpty(deviceLocation.firmwareVersion))
            {
                // infoLabel is itself a child of forceOutputGroup, so this loop hides it too, and
                // the lines below show it again.
                foreach (Control c in forceOutputGroup.Controls)
                {
                    c.Enabled = false;
                    c.Visible = false;
                }

                resetButton.Enabled = true;
                infoLabel.Text = "Firmware v6.29 or greater is required to \n" +
                                    "enable remote force output feature";
                infoLabel.Visible = true;
                infoLabel.Enabled = true;
            }

            // Port 0 lets the operating system pick a free local port on the host address.
            IPEndPoint localIP = new IPEndPoint(NetworkInterface.hostIP, 0);
            socket = new Socket(localIP.Address.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
            socket.Bind(localIP);

            // The timer starts only after the socket is bound, because every tick sends through
            // it.
            updateTimer.Start();
		}

		/// <summary>
		/// Each of the sixteen handlers only passes its box, the command and the 1-based output
		/// number on.
		/// </summary>
		private void forceOutputOn1_CheckedChanged(object sender, EventArgs e)
		{
            ToggleCheckBox((CheckBox)sender, "ON", 1);
		}

        private void forceOutputOn2_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "ON", 2);
        }

        private void forceOutputOn3_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "ON", 3);
        }

        private void forceOutputOn4_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "ON", 4);
        }

        private void forceOutputOn5_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "ON", 5);
        }

        private void forceOutputOn6_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "ON", 6);
        }

        private void forceOutputOn7_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "ON", 7);
        }

        private void forceOutputOn8_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "ON", 8);
        }

        private void forceOutputOff1_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 1);
        }

        private void forceOutputOff2_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 2);
        }

        private void forceOutputOff3_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 3);
        }

        private void forceOutputOff4_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 4);
        }

        private void forceOutputOff5_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 5);
        }

        private void forceOutputOff6_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 6);
        }

        private void forceOutputOff7_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 7);
        }

        private void forceOutputOff8_CheckedChanged(object sender, EventArgs e)
        {
            ToggleCheckBox((CheckBox)sender, "OFF", 8);
        }

        /// <summary>
        /// Checking one side of a pair unchecks the other side. That raises the other box's
        /// CheckedChanged and re-enters this method with an unchecked box, which skips the
        /// exclusivity step and only rebuilds the mask. The mask is sent on the next timer tick,
        /// not here.
        /// </summary>
        private void ToggleCheckBox(CheckBox chkBox, string cmd, int index)
        {
            if (chkBox.Checked)
            {
                if (cmd.ToUpper() == "ON")
                {
                    ((CheckBox)forceOutputGroup.Controls["forceOutputOff" + index.ToString()]).Checked = false;
                }
                else if (cmd.ToUpper() == "OFF")
                {
                    ((CheckBox)forceOutputGroup.Controls["forceOutputOn" + index.ToString()]).Checked = false;
                }
            }

            // Rebuilding from all sixteen boxes each time keeps the mask equal to what the
            // checkboxes show, whatever order the events arrived in.
            forceOutputData[0] = 0;
            forceOutputData[1] = 0;

            for (int i = 0; i < 8; i++)
            {
                if (((CheckBox)forceOutputGroup.Controls["forceOutputOn" + (i+1).ToString()]).Checked)
                {
                    forceOutputData[0] |= (byte)(1 << i);
                    forceOutputData[1] |= (byte)(1 << i);
                }

                if (((CheckBox)forceOutputGroup.Controls["forceOutputOff" + (i + 1).ToString()]).Checked)
                {
                    forceOutputData[0] |= (byte)(1 << i);
                }
            }
        }

        /// <summary>
        /// The zero mask is sent once so no output stays forced after the window goes. The form is
        /// also dropped from Form1's shared list.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            Form1.propertiesList.Remove(this);
            forceOutputData[0] = 0;
            forceOutputData[1] = 0;

            nwkInstance.ForceOutput(socket, forceOutputData, deviceLocation);
            base.OnClosing(e);
        }

        /// <summary>
        /// Runs on the UI thread every 250 ms. It re-sends the mask on every tick, so a forced
        /// state is repeated rather than sent once. If the query leaves statusData null, the
        /// indicators keep their last colours, which are red until the first reply.
        /// </summary>
        private void updateTimer_Tick(object sender, EventArgs e)
        {
            byte[] statusData = null;

            nwkInstance.ForceOutput(socket, forceOutputData, deviceLocation);
            nwkInstance.queryDeviceStatus(socket, ref statusData, deviceLocation);

            if (statusData != null)
            {
                for (int i = 0; i < 8; i++)
                {
                    // Bit i of byte 3 drives input i+1 and bit i of byte 4 drives output i+1. A
                    // set bit shows lime and a clear bit shows light gray.
                    inputLEDList[i].BackColor = ((statusData[3] & (1 << i)) != 0) ? Color.Lime : Color.LightGray;
                    outputLEDList[i].BackColor = ((statusData[4] & (1 << i)) != 0) ? Color.Lime : Color.LightGray;
                }
            }
        }

        private void resetButton_Click(object sender, EventArgs e)
        {
            // The reset goes out only after the user answers Yes.
            if (MessageBox.Show("Reset Device?", "Confirm", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
            {
                nwkInstance.ResetDevice(socket, deviceLocation);
            }
        }

        /// <summary>
        /// This expects a one-character prefix before the digits. With "V6.29", decIndex is 2,
        /// Substring(1, 1) is "6" and "29"/100 is 0.29, giving 6.29. The fraction digits always
        /// count as hundredths, so "V10.5" gives 10.05.
        /// </summary>
        private float ParseFirmwareVersion(string fVersion)
        { 
            //eg. V6.29
            int decIndex = fVersion.LastIndexOf('.');
            int whIndex = decIndex - 1;

            //split into hi and low
            float hiValue = Convert.ToInt32(fVersion.Substring(1, whIndex));
            float lowValue = Convert.ToInt32(fVersion.Substring(decIndex + 1)) / 100.0f;

            return hiValue + lowValue;

        }

        #region Windows Form Designer generated code

        private IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // The status socket bound in Load goes with the window, after the timer that uses it.
            if (disposing && socket != null)
                socket.Close();
            base.Dispose(disposing);
        }

        /// <summary>
        /// The Name strings set here are the keys the constructor and ToggleCheckBox look controls
        /// up by. Output 1 sits on the right (x 285) and output 8 on the left (x 75), and each
        /// checkbox column shares its x position with the indicator of the same number above it.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.deviceStatusGroup = new GroupBox();
            this.inputLEDImg8 = new PictureBox();
            this.inputLEDImg4 = new PictureBox();
            this.inputLEDImg6 = new PictureBox();
            this.inputLEDImg7 = new PictureBox();
            this.inputLEDImg3 = new PictureBox();
            this.inputLEDImg5 = new PictureBox();
            this.inputLEDImg2 = new PictureBox();
            this.inputLEDImg1 = new PictureBox();
            this.outputLEDImg8 = new PictureBox();
            this.outputLEDImg4 = new PictureBox();
            this.outputLEDImg6 = new PictureBox();
            this.outputLEDImg7 = new PictureBox();
            this.outputLEDImg3 = new PictureBox();
            this.outputLEDImg5 = new PictureBox();
            this.outputLEDImg2 = new PictureBox();
            this.outputLEDImg1 = new PictureBox();
            this.label12 = new Label();
            this.label11 = new Label();
            this.label8 = new Label();
            this.label10 = new Label();
            this.label7 = new Label();
            this.label9 = new Label();
            this.label6 = new Label();
            this.label5 = new Label();
            this.label2 = new Label();
            this.label1 = new Label();
            this.forceOutputGroup = new GroupBox();
            this.forceOutputOff8 = new CheckBox();
            this.forceOutputOff6 = new CheckBox();
            this.forceOutputOff7 = new CheckBox();
            this.forceOutputOff5 = new CheckBox();
            this.forceOutputOff4 = new CheckBox();
            this.forceOutputOff3 = new CheckBox();
            this.forceOutputOff2 = new CheckBox();
            this.forceOutputOff1 = new CheckBox();
            this.forceOutputOn8 = new CheckBox();
            this.forceOutputOn6 = new CheckBox();
            this.forceOutputOn7 = new CheckBox();
            this.forceOutputOn5 = new CheckBox();
            this.forceOutputOn4 = new CheckBox();
            this.forceOutputOn3 = new CheckBox();
            this.forceOutputOn2 = new CheckBox();
            this.forceOutputOn1 = new CheckBox();
            this.label3 = new Label();
            this.label4 = new Label();
            this.label13 = new Label();
            this.label14 = new Label();
            this.label15 = new Label();
            this.label16 = new Label();
            this.label17 = new Label();
            this.label18 = new Label();
            this.label19 = new Label();
            this.label20 = new Label();
            this.groupBox1 = new GroupBox();
            this.propertiesLabel = new Label();
            this.updateTimer = new Timer(this.components);
            this.resetButton = new Button();
            this.infoLabel = new Label();
            this.deviceStatusGroup.SuspendLayout();
            ((ISupportInitialize)(this.inputLEDImg8)).BeginInit();
            ((ISupportInitialize)(this.inputLEDImg4)).BeginInit();
            ((ISupportInitialize)(this.inputLEDImg6)).BeginInit();
            ((ISupportInitialize)(this.inputLEDImg7)).BeginInit();
            ((ISupportInitialize)(this.inputLEDImg3)).BeginInit();
            ((ISupportInitialize)(this.inputLEDImg5)).BeginInit();
            ((ISupportInitialize)(this.inputLEDImg2)).BeginInit();
            ((ISupportInitialize)(this.inputLEDImg1)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg8)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg4)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg6)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg7)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg3)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg5)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg2)).BeginInit();
            ((ISupportInitialize)(this.outputLEDImg1)).BeginInit();
            this.forceOutputGroup.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // deviceStatusGroup
            // 
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg8);
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg4);
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg6);
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg7);
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg3);
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg5);
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg2);
            this.deviceStatusGroup.Controls.Add(this.inputLEDImg1);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg8);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg4);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg6);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg7);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg3);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg5);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg2);
            this.deviceStatusGroup.Controls.Add(this.outputLEDImg1);
            this.deviceStatusGroup.Controls.Add(this.label12);
            this.deviceStatusGroup.Controls.Add(this.label11);
            this.deviceStatusGroup.Controls.Add(this.label8);
            this.deviceStatusGroup.Controls.Add(this.label10);
            this.deviceStatusGroup.Controls.Add(this.label7);
            this.deviceStatusGroup.Controls.Add(this.label9);
            this.deviceStatusGroup.Controls.Add(this.label6);
            this.deviceStatusGroup.Controls.Add(this.label5);
            this.deviceStatusGroup.Controls.Add(this.label2);
            this.deviceStatusGroup.Controls.Add(this.label1);
            this.deviceStatusGroup.Location = new Point(15, 15);
            this.deviceStatusGroup.Name = "deviceStatusGroup";
            this.deviceStatusGroup.Size = new Size(330, 90);
            this.deviceStatusGroup.TabIndex = 6;
            this.deviceStatusGroup.TabStop = false;
            this.deviceStatusGroup.Text = "DeviceStatus";
            // 
            // inputLEDImg8
            // 
            this.inputLEDImg8.BackColor = Color.Red;
            this.inputLEDImg8.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg8.Location = new Point(75, 60);
            this.inputLEDImg8.Name = "inputLEDImg8";
            this.inputLEDImg8.Size = new Size(17, 19);
            this.inputLEDImg8.TabIndex = 15;
            this.inputLEDImg8.TabStop = false;
            // 
            // inputLEDImg4
            // 
            this.inputLEDImg4.BackColor = Color.Red;
            this.inputLEDImg4.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg4.Location = new Point(195, 60);
            this.inputLEDImg4.Name = "inputLEDImg4";
            this.inputLEDImg4.Size = new Size(17, 19);
            this.inputLEDImg4.TabIndex = 14;
            this.inputLEDImg4.TabStop = false;
            // 
            // inputLEDImg6
            // 
            this.inputLEDImg6.BackColor = Color.Red;
            this.inputLEDImg6.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg6.Location = new Point(135, 60);
            this.inputLEDImg6.Name = "inputLEDImg6";
            this.inputLEDImg6.Size = new Size(17, 19);
            this.inputLEDImg6.TabIndex = 17;
            this.inputLEDImg6.TabStop = false;
            // 
            // inputLEDImg7
            // 
            this.inputLEDImg7.BackColor = Color.Red;
            this.inputLEDImg7.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg7.Location = new Point(105, 60);
            this.inputLEDImg7.Name = "inputLEDImg7";
            this.inputLEDImg7.Size = new Size(17, 19);
            this.inputLEDImg7.TabIndex = 16;
            this.inputLEDImg7.TabStop = false;
            // 
            // inputLEDImg3
            // 
            this.inputLEDImg3.BackColor = Color.Red;
            this.inputLEDImg3.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg3.Location = new Point(225, 60);
            this.inputLEDImg3.Name = "inputLEDImg3";
            this.inputLEDImg3.Size = new Size(17, 19);
            this.inputLEDImg3.TabIndex = 11;
            this.inputLEDImg3.TabStop = false;
            // 
            // inputLEDImg5
            // 
            this.inputLEDImg5.BackColor = Color.Red;
            this.inputLEDImg5.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg5.Location = new Point(165, 60);
            this.inputLEDImg5.Name = "inputLEDImg5";
            this.inputLEDImg5.Size = new Size(17, 19);
            this.inputLEDImg5.TabIndex = 10;
            this.inputLEDImg5.TabStop = false;
            // 
            // inputLEDImg2
            // 
            this.inputLEDImg2.BackColor = Color.Red;
            this.inputLEDImg2.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg2.Location = new Point(255, 60);
            this.inputLEDImg2.Name = "inputLEDImg2";
            this.inputLEDImg2.Size = new Size(17, 19);
            this.inputLEDImg2.TabIndex = 13;
            this.inputLEDImg2.TabStop = false;
            // 
            // inputLEDImg1
            // 
            this.inputLEDImg1.BackColor = Color.Red;
            this.inputLEDImg1.BorderStyle = BorderStyle.FixedSingle;
            this.inputLEDImg1.Location = new Point(285, 60);
            this.inputLEDImg1.Name = "inputLEDImg1";
            this.inputLEDImg1.Size = new Size(17, 19);
            this.inputLEDImg1.TabIndex = 12;
            this.inputLEDImg1.TabStop = false;
            // 
            // outputLEDImg8
            // 
            this.outputLEDImg8.BackColor = Color.Red;
            this.outputLEDImg8.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg8.Location = new Point(75, 30);
            this.outputLEDImg8.Name = "outputLEDImg8";
            this.outputLEDImg8.Size = new Size(17, 19);
            this.outputLEDImg8.TabIndex = 9;
            this.outputLEDImg8.TabStop = false;
            // 
            // outputLEDImg4
            // 
            this.outputLEDImg4.BackColor = Color.Red;
            this.outputLEDImg4.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg4.Location = new Point(195, 30);
            this.outputLEDImg4.Name = "outputLEDImg4";
            this.outputLEDImg4.Size = new Size(17, 19);
            this.outputLEDImg4.TabIndex = 9;
            this.outputLEDImg4.TabStop = false;
            // 
            // outputLEDImg6
            // 
            this.outputLEDImg6.BackColor = Color.Red;
            this.outputLEDImg6.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg6.Location = new Point(135, 30);
            this.outputLEDImg6.Name = "outputLEDImg6";
            this.outputLEDImg6.Size = new Size(17, 19);
            this.outputLEDImg6.TabIndex = 9;
            this.outputLEDImg6.TabStop = false;
            // 
            // outputLEDImg7
            // 
            this.outputLEDImg7.BackColor = Color.Red;
            this.outputLEDImg7.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg7.Location = new Point(105, 30);
            this.outputLEDImg7.Name = "outputLEDImg7";
            this.outputLEDImg7.Size = new Size(17, 19);
            this.outputLEDImg7.TabIndex = 9;
            this.outputLEDImg7.TabStop = false;
            // 
            // outputLEDImg3
            // 
            this.outputLEDImg3.BackColor = Color.Red;
            this.outputLEDImg3.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg3.Location = new Point(225, 30);
            this.outputLEDImg3.Name = "outputLEDImg3";
            this.outputLEDImg3.Size = new Size(17, 19);
            this.outputLEDImg3.TabIndex = 9;
            this.outputLEDImg3.TabStop = false;
            // 
            // outputLEDImg5
            // 
            this.outputLEDImg5.BackColor = Color.Red;
            this.outputLEDImg5.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg5.Location = new Point(165, 30);
            this.outputLEDImg5.Name = "outputLEDImg5";
            this.outputLEDImg5.Size = new Size(17, 19);
            this.outputLEDImg5.TabIndex = 9;
            this.outputLEDImg5.TabStop = false;
            // 
            // outputLEDImg2
            // 
            this.outputLEDImg2.BackColor = Color.Red;
            this.outputLEDImg2.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg2.Location = new Point(255, 30);
            this.outputLEDImg2.Name = "outputLEDImg2";
            this.outputLEDImg2.Size = new Size(17, 19);
            this.outputLEDImg2.TabIndex = 9;
            this.outputLEDImg2.TabStop = false;
            // 
            // outputLEDImg1
            // 
            this.outputLEDImg1.BackColor = Color.Red;
            this.outputLEDImg1.BorderStyle = BorderStyle.FixedSingle;
            this.outputLEDImg1.Location = new Point(285, 30);
            this.outputLEDImg1.Name = "outputLEDImg1";
            this.outputLEDImg1.Size = new Size(17, 19);
            this.outputLEDImg1.TabIndex = 9;
            this.outputLEDImg1.TabStop = false;
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new Point(75, 15);
            this.label12.Name = "label12";
            this.label12.Size = new Size(13, 13);
            this.label12.TabIndex = 9;
            this.label12.Text = "8";
            this.label12.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new Point(105, 15);
            this.label11.Name = "label11";
            this.label11.Size = new Size(13, 13);
            this.label11.TabIndex = 9;
            this.label11.Text = "7";
            this.label11.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new Point(195, 15);
            this.label8.Name = "label8";
            this.label8.Size = new Size(13, 13);
            this.label8.TabIndex = 9;
            this.label8.Text = "4";
            this.label8.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new Point(135, 15);
            this.label10.Name = "label10";
            this.label10.Size = new Size(13, 13);
            this.label10.TabIndex = 9;
            this.label10.Text = "6";
            this.label10.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new Point(225, 15);
            this.label7.Name = "label7";
            this.label7.Size = new Size(13, 13);
            this.label7.TabIndex = 9;
            this.label7.Text = "3";
            this.label7.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new Point(165, 15);
            this.label9.Name = "label9";
            this.label9.Size = new Size(13, 13);
            this.label9.TabIndex = 9;
            this.label9.Text = "5";
            this.label9.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new Point(255, 15);
            this.label6.Name = "label6";
            this.label6.Size = new Size(13, 13);
            this.label6.TabIndex = 9;
            this.label6.Text = "2";
            this.label6.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new Point(285, 15);
            this.label5.Name = "label5";
            this.label5.Size = new Size(13, 13);
            this.label5.TabIndex = 9;
            this.label5.Text = "1";
            this.label5.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new Point(30, 60);
            this.label2.Name = "label2";
            this.label2.Size = new Size(31, 13);
            this.label2.TabIndex = 8;
            this.label2.Text = "Input";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new Point(30, 30);
            this.label1.Name = "label1";
            this.label1.Size = new Size(39, 13);
            this.label1.TabIndex = 7;
            this.label1.Text = "Output";
            // 
            // forceOutputGroup
            // 
            this.forceOutputGroup.Controls.Add(this.infoLabel);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff8);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff6);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff7);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff5);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff4);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff3);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff2);
            this.forceOutputGroup.Controls.Add(this.forceOutputOff1);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn8);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn6);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn7);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn5);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn4);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn3);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn2);
            this.forceOutputGroup.Controls.Add(this.forceOutputOn1);
            this.forceOutputGroup.Controls.Add(this.label3);
            this.forceOutputGroup.Controls.Add(this.label4);
            this.forceOutputGroup.Controls.Add(this.label13);
            this.forceOutputGroup.Controls.Add(this.label14);
            this.forceOutputGroup.Controls.Add(this.label15);
            this.forceOutputGroup.Controls.Add(this.label16);
            this.forceOutputGroup.Controls.Add(this.label17);
            this.forceOutputGroup.Controls.Add(this.label18);
            this.forceOutputGroup.Controls.Add(this.label19);
            this.forceOutputGroup.Controls.Add(this.label20);
            this.forceOutputGroup.Location = new Point(15, 120);
            this.forceOutputGroup.Name = "forceOutputGroup";
            this.forceOutputGroup.Size = new Size(330, 90);
            this.forceOutputGroup.TabIndex = 10;
            this.forceOutputGroup.TabStop = false;
            this.forceOutputGroup.Text = "Force Output";
            // 
            // forceOutputOff8
            // 
            this.forceOutputOff8.AutoSize = true;
            this.forceOutputOff8.Location = new Point(75, 60);
            this.forceOutputOff8.Name = "forceOutputOff8";
            this.forceOutputOff8.Size = new Size(15, 14);
            this.forceOutputOff8.TabIndex = 25;
            this.forceOutputOff8.UseVisualStyleBackColor = true;
            this.forceOutputOff8.CheckedChanged += new EventHandler(this.forceOutputOff8_CheckedChanged);
            // 
            // forceOutputOff6
            // 
            this.forceOutputOff6.AutoSize = true;
            this.forceOutputOff6.Location = new Point(135, 60);
            this.forceOutputOff6.Name = "forceOutputOff6";
            this.forceOutputOff6.Size = new Size(15, 14);
            this.forceOutputOff6.TabIndex = 24;
            this.forceOutputOff6.UseVisualStyleBackColor = true;
            this.forceOutputOff6.CheckedChanged += new EventHandler(this.forceOutputOff6_CheckedChanged);
            // 
            // forceOutputOff7
            // 
            this.forceOutputOff7.AutoSize = true;
            this.forceOutputOff7.Location = new Point(105, 60);
            this.forceOutputOff7.Name = "forceOutputOff7";
            this.forceOutputOff7.Size = new Size(15, 14);
            this.forceOutputOff7.TabIndex = 23;
            this.forceOutputOff7.UseVisualStyleBackColor = true;
            this.forceOutputOff7.CheckedChanged += new EventHandler(this.forceOutputOff7_CheckedChanged);
            // 
            // forceOutputOff5
            // 
            this.forceOutputOff5.AutoSize = true;
            this.forceOutputOff5.Location = new Point(165, 60);
            this.forceOutputOff5.Name = "forceOutputOff5";
            this.forceOutputOff5.Size = new Size(15, 14);
            this.forceOutputOff5.TabIndex = 22;
            this.forceOutputOff5.UseVisualStyleBackColor = true;
            this.forceOutputOff5.CheckedChanged += new EventHandler(this.forceOutputOff5_CheckedChanged);
            // 
            // forceOutputOff4
            // 
            this.forceOutputOff4.AutoSize = true;
            this.forceOutputOff4.Location = new Point(195, 60);
            this.forceOutputOff4.Name = "forceOutputOff4";
            this.forceOutputOff4.Size = new Size(15, 14);
            this.forceOutputOff4.TabIndex = 21;
            this.forceOutputOff4.UseVisualStyleBackColor = true;
            this.forceOutputOff4.CheckedChanged += new EventHandler(this.forceOutputOff4_CheckedChanged);
            // 
            // forceOutputOff3
            // 
            this.forceOutputOff3.AutoSize = true;
            this.forceOutputOff3.Location = new Point(225, 60);
            this.forceOutputOff3.Name = "forceOutputOff3";
            this.forceOutputOff3.Size = new Size(15, 14);
            this.forceOutputOff3.TabIndex = 20;
            this.forceOutputOff3.UseVisualStyleBackColor = true;
            this.forceOutputOff3.CheckedChanged += new EventHandler(this.forceOutputOff3_CheckedChanged);
            // 
            // forceOutputOff2
            // 
            this.forceOutputOff2.AutoSize = true;
            this.forceOutputOff2.Location = new Point(255, 60);
            this.forceOutputOff2.Name = "forceOutputOff2";
            this.forceOutputOff2.Size = new Size(15, 14);
            this.forceOutputOff2.TabIndex = 19;
            this.forceOutputOff2.UseVisualStyleBackColor = true;
            this.forceOutputOff2.CheckedChanged += new EventHandler(this.forceOutputOff2_CheckedChanged);
            // 
            // forceOutputOff1
            // 
            this.forceOutputOff1.AutoSize = true;
            this.forceOutputOff1.Location = new Point(285, 60);
            this.forceOutputOff1.Name = "forceOutputOff1";
            this.forceOutputOff1.Size = new Size(15, 14);
            this.forceOutputOff1.TabIndex = 18;
            this.forceOutputOff1.UseVisualStyleBackColor = true;
            this.forceOutputOff1.CheckedChanged += new EventHandler(this.forceOutputOff1_CheckedChanged);
            // 
            // forceOutputOn8
            // 
            this.forceOutputOn8.AutoSize = true;
            this.forceOutputOn8.Location = new Point(75, 30);
            this.forceOutputOn8.Name = "forceOutputOn8";
            this.forceOutputOn8.Size = new Size(15, 14);
            this.forceOutputOn8.TabIndex = 17;
            this.forceOutputOn8.UseVisualStyleBackColor = true;
            this.forceOutputOn8.CheckedChanged += new EventHandler(this.forceOutputOn8_CheckedChanged);
            // 
            // forceOutputOn6
            // 
            this.forceOutputOn6.AutoSize = true;
            this.forceOutputOn6.Location = new Point(135, 30);
            this.forceOutputOn6.Name = "forceOutputOn6";
            this.forceOutputOn6.Size = new Size(15, 14);
            this.forceOutputOn6.TabIndex = 16;
            this.forceOutputOn6.UseVisualStyleBackColor = true;
            this.forceOutputOn6.CheckedChanged += new EventHandler(this.forceOutputOn6_CheckedChanged);
            // 
            // forceOutputOn7
            // 
            this.forceOutputOn7.AutoSize = true;
            this.forceOutputOn7.Location = new Point(105, 30);
            this.forceOutputOn7.Name = "forceOutputOn7";
            this.forceOutputOn7.Size = new Size(15, 14);
            this.forceOutputOn7.TabIndex = 15;
            this.forceOutputOn7.UseVisualStyleBackColor = true;
            this.forceOutputOn7.CheckedChanged += new EventHandler(this.forceOutputOn7_CheckedChanged);
            // 
            // forceOutputOn5
            // 
            this.forceOutputOn5.AutoSize = true;
            this.forceOutputOn5.Location = new Point(165, 30);
            this.forceOutputOn5.Name = "forceOutputOn5";
            this.forceOutputOn5.Size = new Size(15, 14);
            this.forceOutputOn5.TabIndex = 14;
            this.forceOutputOn5.UseVisualStyleBackColor = true;
            this.forceOutputOn5.CheckedChanged += new EventHandler(this.forceOutputOn5_CheckedChanged);
            // 
            // forceOutputOn4
            // 
            this.forceOutputOn4.AutoSize = true;
            this.forceOutputOn4.Location = new Point(195, 30);
            this.forceOutputOn4.Name = "forceOutputOn4";
            this.forceOutputOn4.Size = new Size(15, 14);
            this.forceOutputOn4.TabIndex = 13;
            this.forceOutputOn4.UseVisualStyleBackColor = true;
            this.forceOutputOn4.CheckedChanged += new EventHandler(this.forceOutputOn4_CheckedChanged);
            // 
            // forceOutputOn3
            // 
            this.forceOutputOn3.AutoSize = true;
            this.forceOutputOn3.Location = new Point(225, 30);
            this.forceOutputOn3.Name = "forceOutputOn3";
            this.forceOutputOn3.Size = new Size(15, 14);
            this.forceOutputOn3.TabIndex = 12;
            this.forceOutputOn3.UseVisualStyleBackColor = true;
            this.forceOutputOn3.CheckedChanged += new EventHandler(this.forceOutputOn3_CheckedChanged);
            // 
            // forceOutputOn2
            // 
            this.forceOutputOn2.AutoSize = true;
            this.forceOutputOn2.Location = new Point(255, 30);
            this.forceOutputOn2.Name = "forceOutputOn2";
            this.forceOutputOn2.Size = new Size(15, 14);
            this.forceOutputOn2.TabIndex = 11;
            this.forceOutputOn2.UseVisualStyleBackColor = true;
            this.forceOutputOn2.CheckedChanged += new EventHandler(this.forceOutputOn2_CheckedChanged);
            // 
            // forceOutputOn1
            // 
            this.forceOutputOn1.AutoSize = true;
            this.forceOutputOn1.Location = new Point(285, 30);
            this.forceOutputOn1.Name = "forceOutputOn1";
            this.forceOutputOn1.Size = new Size(15, 14);
            this.forceOutputOn1.TabIndex = 10;
            this.forceOutputOn1.UseVisualStyleBackColor = true;
            this.forceOutputOn1.CheckedChanged += new EventHandler(this.forceOutputOn1_CheckedChanged);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new Point(75, 15);
            this.label3.Name = "label3";
            this.label3.Size = new Size(13, 13);
            this.label3.TabIndex = 9;
            this.label3.Text = "8";
            this.label3.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new Point(105, 15);
            this.label4.Name = "label4";
            this.label4.Size = new Size(13, 13);
            this.label4.TabIndex = 9;
            this.label4.Text = "7";
            this.label4.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Location = new Point(195, 15);
            this.label13.Name = "label13";
            this.label13.Size = new Size(13, 13);
            this.label13.TabIndex = 9;
            this.label13.Text = "4";
            this.label13.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Location = new Point(135, 15);
            this.label14.Name = "label14";
            this.label14.Size = new Size(13, 13);
            this.label14.TabIndex = 9;
            this.label14.Text = "6";
            this.label14.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new Point(225, 15);
            this.label15.Name = "label15";
            this.label15.Size = new Size(13, 13);
            this.label15.TabIndex = 9;
            this.label15.Text = "3";
            this.label15.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new Point(165, 15);
            this.label16.Name = "label16";
            this.label16.Size = new Size(13, 13);
            this.label16.TabIndex = 9;
            this.label16.Text = "5";
            this.label16.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new Point(255, 15);
            this.label17.Name = "label17";
            this.label17.Size = new Size(13, 13);
            this.label17.TabIndex = 9;
            this.label17.Text = "2";
            this.label17.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new Point(285, 15);
            this.label18.Name = "label18";
            this.label18.Size = new Size(13, 13);
            this.label18.TabIndex = 9;
            this.label18.Text = "1";
            this.label18.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Location = new Point(15, 60);
            this.label19.Name = "label19";
            this.label19.Size = new Size(51, 13);
            this.label19.TabIndex = 8;
            this.label19.Text = "Force Off";
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new Point(15, 30);
            this.label20.Name = "label20";
            this.label20.Size = new Size(51, 13);
            this.label20.TabIndex = 7;
            this.label20.Text = "Force On";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.propertiesLabel);
            this.groupBox1.Location = new Point(360, 15);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new Size(200, 195);
            this.groupBox1.TabIndex = 11;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Device Properties";
            // 
            // propertiesLabel
            // 
            this.propertiesLabel.AutoSize = true;
            this.propertiesLabel.Location = new Point(15, 30);
            this.propertiesLabel.Name = "propertiesLabel";
            this.propertiesLabel.Size = new Size(0, 13);
            this.propertiesLabel.TabIndex = 0;
            // 
            // updateTimer
            // 
            this.updateTimer.Interval = 250;
            this.updateTimer.Tick += new EventHandler(this.updateTimer_Tick);
            // 
            // resetButton
            // 
            this.resetButton.Location = new Point(15, 225);
            this.resetButton.Name = "resetButton";
            this.resetButton.Size = new Size(105, 30);
            this.resetButton.TabIndex = 12;
            this.resetButton.Text = "Reset Device";
            this.resetButton.UseVisualStyleBackColor = true;
            this.resetButton.Click += new EventHandler(this.resetButton_Click);
            // 
            // infoLabel
            // 
            this.infoLabel.AutoSize = true;
            this.infoLabel.Location = new Point(15, 31);
            this.infoLabel.Name = "infoLabel";
            this.infoLabel.Size = new Size(0, 13);
            this.infoLabel.TabIndex = 13;
            // 
            // DevicePropertiesForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(574, 282);
            this.Controls.Add(this.resetButton);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.forceOutputGroup);
            this.Controls.Add(this.deviceStatusGroup);
            this.Name = "DevicePropertiesForm";
            this.Text = "DevicePropertiesForm";
            this.Load += new EventHandler(this.ForceOutputForm_Load);
            this.deviceStatusGroup.ResumeLayout(false);
            this.deviceStatusGroup.PerformLayout();
            ((ISupportInitialize)(this.inputLEDImg8)).EndInit();
            ((ISupportInitialize)(this.inputLEDImg4)).EndInit();
            ((ISupportInitialize)(this.inputLEDImg6)).EndInit();
            ((ISupportInitialize)(this.inputLEDImg7)).EndInit();
            ((ISupportInitialize)(this.inputLEDImg3)).EndInit();
            ((ISupportInitialize)(this.inputLEDImg5)).EndInit();
            ((ISupportInitialize)(this.inputLEDImg2)).EndInit();
            ((ISupportInitialize)(this.inputLEDImg1)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg8)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg4)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg6)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg7)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg3)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg5)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg2)).EndInit();
            ((ISupportInitialize)(this.outputLEDImg1)).EndInit();
            this.forceOutputGroup.ResumeLayout(false);
            this.forceOutputGroup.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
        }

        private GroupBox deviceStatusGroup;
        private Label label2;
        private Label label1;
        private PictureBox outputLEDImg8;
        private PictureBox outputLEDImg4;
        private Label label12;
        private Label label11;
        private Label label8;
        private Label label10;
        private Label label7;
        private Label label9;
        private Label label6;
        private PictureBox outputLEDImg7;
        private Label label5;
        private PictureBox outputLEDImg6;
        private PictureBox outputLEDImg3;
        private PictureBox outputLEDImg5;
        private PictureBox outputLEDImg2;
        private PictureBox outputLEDImg1;
        private PictureBox inputLEDImg8;
        private PictureBox inputLEDImg4;
        private PictureBox inputLEDImg6;
        private PictureBox inputLEDImg7;
        private PictureBox inputLEDImg3;
        private PictureBox inputLEDImg5;
        private PictureBox inputLEDImg2;
        private PictureBox inputLEDImg1;
        private GroupBox forceOutputGroup;
        private CheckBox forceOutputOff8;
        private CheckBox forceOutputOff6;
        private CheckBox forceOutputOff7;
        private CheckBox forceOutputOff5;
        private CheckBox forceOutputOff4;
        private CheckBox forceOutputOff3;
        private CheckBox forceOutputOff2;
        private CheckBox forceOutputOff1;
        private CheckBox forceOutputOn8;
        private CheckBox forceOutputOn6;
        private CheckBox forceOutputOn7;
        private CheckBox forceOutputOn5;
        private CheckBox forceOutputOn4;
        private CheckBox forceOutputOn3;
        private CheckBox forceOutputOn2;
        private CheckBox forceOutputOn1;
        private Label label3;
        private Label label4;
        private Label label13;
        private Label label14;
        private Label label15;
        private Label label16;
        private Label label17;
        private Label label18;
        private Label label19;
        private Label label20;
        private GroupBox groupBox1;
        private Label propertiesLabel;
        /// <summary>
        /// This is the Windows Forms timer, so its Tick can touch controls directly. Because it is
        /// registered in components, Dispose stops it.
        /// </summary>
        private Timer updateTimer;
        private Button resetButton;
        private Label infoLabel;

        #endregion
	}
}
