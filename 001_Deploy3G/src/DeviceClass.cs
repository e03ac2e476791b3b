/*
 * Dialog form that adds a device to the project, edits a project device, or downloads a
 * configuration to one or more devices on the network, depending on which constructor builds it.
 * Each constructor records its mode in configurationState before InitializeComponent runs. The
 * Load handler then fills the IP, mask, gateway and routing boxes from the host address, the
 * project's device list or the passed DeviceConfiguration. btnSave_Click validates the boxes and,
 * by mode, either writes entries into activeProject.DeviceList and sets Form1.isProjectModified,
 * or sends the data through Form1.nwkInstance. The IP boxes run from txtBoxDeviceIP3 as the first
 * octet to txtBoxDeviceIP0 as the fourth, which also serves as the device ID.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.IO;
using System.Globalization;


namespace Deploy3G
{
    public partial class DeviceClass : Form
    {
        /// <summary>
        /// The project the dialog reads from and writes into; changes land directly in its
        /// DeviceList array.
        /// </summary>
        ProjectConfiguration activeProject;
        String activeProjectPath;
        System.Xml.Serialization.XmlSerializer xs;
        /// <summary>
        /// Set true at the top of btnSave_Click, before any validation, so it is also true after a
        /// Save that returned early with an error; Cancel leaves it unchanged.
        /// </summary>
        public bool Updated;

        /// <summary>
        /// Shared tail of every constructor: builds the controls, keeps the project and path,
        /// creates an XmlSerializer for ProjectConfiguration, and clears the instruction label that
        /// the designer filled with placeholder text.
        /// </summary>
        private void initalizeClass(ProjectConfiguration project, String lactiveProjectPath)
        {
            InitializeComponent();
            activeProject = project;
            activeProjectPath = lactiveProjectPath;
            xs = new System.Xml.Serialization.XmlSerializer(typeof(ProjectConfiguration));
            lblInstruct.Text = "";
        }

        //Configuration state define 

        private const int ADD_DEVICE = 0;
        /// <summary>
        /// The three values of configurationState; the Load handler and btnSave_Click each branch
        /// on them.
        /// </summary>
        private const int MODIFY_DEVICE_CONFIGURATION = 1;
        private const int EDIT_DOWNLOAD_DEVICE_CONFIGURATION = 2;

        /// <summary>
        /// Device ID that the dialog edits or downloads to; it stays -1 in add mode. Modify mode
        /// matches it against each project device's numeric DeviceID, and download mode casts it to
        /// byte as the target address.
        /// </summary>
        private int ModifyDevice = -1;
        /// <summary>
        /// In download mode it starts as the configuration passed in and fills the boxes;
        /// btnSave_Click later replaces it with a configuration built from the boxes.
        /// </summary>
        private DeviceConfiguration currDeviceConfig;
        private int configurationState;
        /// <summary>
        /// Position in activeProject.DeviceList of the device being modified; the Load handler
        /// finds it and btnSave_Click reuses it. It equals the list length when no ID matched.
        /// </summary>
        private int deviceIndex;
        /// <summary>
        /// Devices chosen on the network for download mode; more than one entry switches the dialog
        /// to the bulk IP update path.
        /// </summary>
        private DeviceLocation[] nwkSelectDevices;

        /// <summary>
        /// Add mode; the Load handler proposes addresses on the host PC's subnet.
        /// </summary>
        public DeviceClass(ProjectConfiguration project, String lactiveProjectPath)
        {
            configurationState = ADD_DEVICE;
            initalizeClass(project, lactiveProjectPath);
        }

        /// <summary>
        /// Modify mode for the project device whose DeviceID converts to the given number.
        /// </summary>
        public DeviceClass(ProjectConfiguration project, String lactiveProjectPath, int DeviceID)
        {
            ModifyDevice = DeviceID;
            configurationState = MODIFY_DEVICE_CONFIGURATION;
            initalizeClass(project, lactiveProjectPath);
        }

        /// <summary>
        /// Download mode: dconf prefills the boxes and DeviceID is the address the configuration is
        /// sent to. _SelItems must have at least one entry, since the Load handler reads its length
        /// and its first element.
        /// </summary>
        public DeviceClass(ProjectConfiguration project, String lactiveProjectPath, DeviceConfiguration dconf, int DeviceID, DeviceLocation[] _SelItems)
        {
            nwkSelectDevices = _SelItems;
            configurationState = EDIT_DOWNLOAD_DEVICE_CONFIGURATION;
            currDeviceConfig = dconf;
            ModifyDevice = DeviceID;
            initalizeClass(project, lactiveProjectPath);
        }

        /// <summary>
        /// Runs on the form's Load event, after the constructor has set the mode, and fills the
        /// boxes for that mode. The modes don't overlap, so exactly one of the three blocks runs.
        /// </summary>
        private void AddDevice_Load(object sender, EventArgs e)
        {
            String[] subnetSeg;
            if (configurationState == MODIFY_DEVICE_CONFIGURATION)
            {
                btnSave.Text = "Save";
                // Linear search for the device whose numeric DeviceID equals ModifyDevice; stored
                // IDs "5" and "005" both convert to 5 and match.
                deviceIndex = 0;
                while (activeProject.DeviceList != null && deviceIndex < activeProject.DeviceList.Length)
                {
                    if (Convert.ToInt16(activeProject.DeviceList[deviceIndex].Configuration.DeviceID) == ModifyDevice)
                        break;
                    deviceIndex++;
                }

                try
                {
                    subnetSeg = activeProject.DeviceList[deviceIndex].Configuration.NetworkMask.Split('.');
                }
                catch (NullReferenceException)
                {
                    subnetSeg = ("255.255.255.0").Split('.');
                }
                txtSubnetMask3.Text = subnetSeg[0];
                txtSubnetMask2.Text = subnetSeg[1];
                txtSubnetMask1.Text = subnetSeg[2];
                txtSubnetMask0.Text = subnetSeg[3];

                try
                {
                    subnetSeg = activeProject.DeviceList[deviceIndex].Configuration.NetworkGateWay.Split('.');
                }
                catch (NullReferenceException)
                {
                    // NetworkIP holds only three octets, so appending ".1" makes a full address: a
                    // NetworkIP of "192.168.1" gives gateway 192.168.1.1.
                    subnetSeg = (activeProject.DeviceList[deviceIndex].Configuration.NetworkIP + ".1").Split('.');
                }
                txtGateWay3.Text = subnetSeg[0];
                txtGateWay2.Text = subnetSeg[1];
                txtGateWay1.Text = subnetSeg[2];
                txtGateWay0.Text = subnetSeg[3];

                // Only three parts are read from NetworkIP; the fourth octet shown is the device
                // ID itself.
                subnetSeg = activeProject.DeviceList[deviceIndex].Configuration.NetworkIP.Split('.');
                txtBoxDeviceIP3.Text = subnetSeg[0];
                txtBoxDeviceIP2.Text = subnetSeg[1];
                txtBoxDeviceIP1.Text = subnetSeg[2];
                txtBoxDeviceIP0.Text = ModifyDevice.ToString();
                txtBxDivertLBranch.Text = activeProject.DeviceList[deviceIndex].Configuration.DivertLBranch;
                txtBxDivertRBranch.Text = activeProject.DeviceList[deviceIndex].Configuration.DivertRBranch;
                txtBxDownStream.Text = activeProject.DeviceList[deviceIndex].Configuration.DownStream;
                txtBxMergeBranch.Text = activeProject.DeviceList[deviceIndex].Configuration.MergeBranch;
                txtBxUpStream.Text = activeProject.DeviceList[deviceIndex].Configuration.UpStream;
                txtBxHostID.Text = activeProject.DeviceList[deviceIndex].Configuration.HostID;
                // Flags are stored as the strings "true" and "false"; any other value, null
                // included, leaves the box unchecked.
                chkboxRemoteIO.Checked = (activeProject.DeviceList[deviceIndex].Configuration.NetworkIO == "true");
                cbCB14.Checked = (activeProject.DeviceList[deviceIndex].Configuration.CB14 == "true");
                txtCW15.Text = activeProject.DeviceList[deviceIndex].Configuration.CW15;

            }

            if(configurationState == EDIT_DOWNLOAD_DEVICE_CONFIGURATION)
            {
                // Several devices selected: only the shared IP, mask and gateway can be changed,
                // so the per-device routing fields are cleared and disabled.
                if (nwkSelectDevices.Length > 1)
                {
                    bool foundBadFirmware = false;

                    foreach(DeviceLocation dl in nwkSelectDevices)
                    {
                        // Reads each firmwareVersion as a number in the invariant culture, so
                        // "6.27" parses with a dot on any system locale; text that is not a number
                        // throws here. The loop stops at the first device below 6.28.
                        if(Convert.ToSingle(dl.firmwareVersion, CultureInfo.InvariantCulture) < 6.28)
                        {
                            foundBadFirmware = true;
                            break;
                        }
                    }
                    
                    if(foundBadFirmware)
                    {
                        // Only a warning: the dialog still opens, and the download is still tried
                        // on every selected device.
                        MessageBox.Show("One or more of the selected devices has a firmware version older than 6.28.\nTo download subnet mask and gateway data, firmware 6.28 or newer is required", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }

                    subnetSeg = currDeviceConfig.NetworkIP.Split('.');
                    txtBoxDeviceIP3.Text = subnetSeg[0];
                    txtBoxDeviceIP2.Text = subnetSeg[1];
                    txtBoxDeviceIP1.Text = subnetSeg[2];
                    // Left blank because the fourth octet differs per device; btnSave_Click
                    // accepts blank or a 0XX, 1XX or 2XX pattern here.
                    txtBoxDeviceIP0.Text = string.Empty;

                    

                    try
                    {
                        subnetSeg = currDeviceConfig.NetworkMask.Split('.');
                    }
                    catch (NullReferenceException)
                    {
                        subnetSeg = ("255.255.255.0").Split('.');
                    }

                    try
                    {
                        subnetSeg = currDeviceConfig.NetworkGateWay.Split('.');
                    }
                    catch (NullReferenceException)
                    {
                        subnetSeg = (currDeviceConfig.NetworkIP + ".1").Split('.');
                    }

                    txtBxDivertLBranch.Text = "";
                    txtBxDivertRBranch.Text = "";
                    txtBxDownStream.Text = "";
                    txtBxMergeBranch.Text = "";
                    txtBxUpStream.Text = "";

                    txtBxHostID.Text = "";
                    chkboxRemoteIO.Checked = false;
                    cbCB14.Checked = false;
                    txtCW15.Text = "";


                    txtBxDivertLBranch.Enabled = false;
                    txtBxDivertRBranch.Enabled = false;
                    txtBxDownStream.Enabled = false;
                    txtBxMergeBranch.Enabled = false;
                    txtBxUpStream.Enabled = false;

                    txtBxHostID.Enabled = false;
                    chkboxRemoteIO.Enabled = false;

                    cbCB14.Enabled = false;                   
                    txtCW15.Enabled = false;

                    // Shows the user which fourth-octet entries the bulk path accepts.
                    lblInstruct.Text = "(0xx, 1xx, or 2xx or Blank)";
                    btnSave.Text = "Update IP Address";

                }
                else
                {
                    // One device: with firmware below 6.28, the IP and routing boxes stay
                    // editable, but the mask and gateway boxes are disabled while still showing
                    // their values.
                    if (Convert.ToSingle(nwkSelectDevices[0].firmwareVersion, CultureInfo.InvariantCulture) < 6.28)
                    {
                        txtSubnetMask3.Enabled = false;
                        txtSubnetMask2.Enabled = false;
                        txtSubnetMask1.Enabled = false;
                        txtSubnetMask0.Enabled = false;

                        txtGateWay3.Enabled = false;
                        txtGateWay2.Enabled = false;
                        txtGateWay1.Enabled = false;
                        txtGateWay0.Enabled = false;
                    }

                    subnetSeg = currDeviceConfig.NetworkIP.Split('.');
                    txtBoxDeviceIP3.Text = subnetSeg[0];
                    txtBoxDeviceIP2.Text = subnetSeg[1];
                    txtBoxDeviceIP1.Text = subnetSeg[2];
                    // DeviceID is a string in DeviceConfiguration and fills the fourth octet box
                    // as is.
                    txtBoxDeviceIP0.Text = currDeviceConfig.DeviceID.ToString();

                    try
                    {
                        subnetSeg = currDeviceConfig.NetworkMask.Split('.');
                    }
                    catch (NullReferenceException)
                    {
                        subnetSeg = ("255.255.255.0").Split('.');
                    }
                    txtSubnetMask3.Text = subnetSeg[0];
                    txtSubnetMask2.Text = subnetSeg[1];
                    txtSubnetMask1.Text = subnetSeg[2];
                    txtSubnetMask0.Text = subnetSeg[3];


                    try
                    {
                        subnetSeg = currDeviceConfig.NetworkGateWay.Split('.');
                    }
                    catch (NullReferenceException)
                    {
                        subnetSeg = (currDeviceConfig.NetworkIP + ".1").Split('.');
                    }
                    txtGateWay3.Text = subnetSeg[0];
                    txtGateWay2.Text = subnetSeg[1];
                    txtGateWay1.Text = subnetSeg[2];
                    txtGateWay0.Text = subnetSeg[3];

                    txtBxDivertLBranch.Text = currDeviceConfig.DivertLBranch;
                    txtBxDivertRBranch.Text = currDeviceConfig.DivertRBranch;
                    txtBxDownStream.Text = currDeviceConfig.DownStream;
                    txtBxMergeBranch.Text = currDeviceConfig.MergeBranch;
                    txtBxUpStream.Text = currDeviceConfig.UpStream;
                    txtBxHostID.Text = currDeviceConfig.HostID;
                    chkboxRemoteIO.Checked = (currDeviceConfig.NetworkIO == "true");
                    cbCB14.Checked = (currDeviceConfig.CB14 == "true");
                    txtCW15.Text = currDeviceConfig.CW15;
                    // btnSave_Click sends this configuration to the device at ModifyDevice.
                    btnSave.Text = "Download Configuration";
                }
            }

            if (configurationState == ADD_DEVICE)
            {
                System.Net.IPAddress hostPC = System.Net.IPAddress.Parse(Form1.nwkInstance.gethostIP());   //To get the host IP Address
                // GetAddressBytes returns the octets from first to last, so index 0 goes to
                // txtBoxDeviceIP3.
                byte[] hostOctets = hostPC.GetAddressBytes();

                txtBoxDeviceIP3.Text = hostOctets[0].ToString();
                txtBoxDeviceIP2.Text = hostOctets[1].ToString();
                txtBoxDeviceIP1.Text = hostOctets[2].ToString();
                txtBoxDeviceIP0.Text = (hostOctets[3] + 1).ToString();

                txtSubnetMask3.Text = "255";
                txtSubnetMask2.Text = "255";
                txtSubnetMask1.Text = "255";
                txtSubnetMask0.Text = "0";

                txtGateWay3.Text = hostOctets[0].ToString();
                txtGateWay2.Text = hostOctets[1].ToString();
                txtGateWay1.Text = hostOctets[2].ToString();
                txtGateWay0.Text = "1";

                // These defaults match the designer's, except CW:15, which is set to 0 here while
                // the designer has 8.
                txtBxDivertLBranch.Text = "None";
                txtBxDivertRBranch.Text = "None";
                txtBxDownStream.Text = "+One";
                txtBxMergeBranch.Text = "None";
                txtBxUpStream.Text = "-One";

                txtBxHostID.Text = "None";
                
                chkboxRemoteIO.Checked = true;
                cbCB14.Checked = true;     
                txtCW15.Text = "0";
                btnSave.Text = "Add Device";
            }
        }

        private void cboxProgramList_SelectedIndexChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Validates the boxes and acts by mode. The bulk download path ends on its own. Otherwise
        /// one set of checks runs, then modify replaces a project entry, add inserts one device or
        /// a range, and single download sends to the device. Each failing check shows its own
        /// message, so one click can show several before returning.
        /// </summary>
        public void btnSave_Click(object sender, EventArgs e)
        {
            int start, end;
            bool show_error=false;
            Updated = true;
            
            // Bulk path: any box may be blank. Blank mask and gateway octets are sent as "n", and
            // a blank IP octet as an empty string.
            if(configurationState == EDIT_DOWNLOAD_DEVICE_CONFIGURATION && nwkSelectDevices.Length > 1)
            {
                try
                {
                    // The uppercase text is compared, so "0xx" and "0XX" both pass. " 0xx" with a
                    // leading space fails, because only the blank test trims.
                    if (txtBoxDeviceIP0.Text.Trim() != "" && txtBoxDeviceIP0.Text.ToUpper() != "0XX" && txtBoxDeviceIP0.Text.ToUpper() != "1XX" && txtBoxDeviceIP0.Text.ToUpper() != "2XX")
                    {
                        show_error = true;
                        MessageBox.Show("4th Octet can be blank or 0xx, 1xx, 2xx");
                    }
                        

                    if (txtBoxDeviceIP1.Text.Trim() != "")
                    {
                        // Convert.ToByte throws on text that is not a whole number from 0 to 255,
                        // such as "300" or "a". The catch below turns that into "Invalid Numeric
                        // Value", so only 255 reaches the upper-bound test here.
                        if (Convert.ToByte(txtBoxDeviceIP1.Text) < 0 || Convert.ToByte(txtBoxDeviceIP1.Text) > 254)
                        {
                            show_error = true;
                            MessageBox.Show("IP address can be 0 thru 254 or blank");
                        }
                    }

                    if (txtBoxDeviceIP2.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtBoxDeviceIP2.Text) < 0 || Convert.ToByte(txtBoxDeviceIP2.Text) > 254)
                        {
                            show_error = true;
                            MessageBox.Show("IP address can be 0 thru 254 or blank");
                        }
                    }

                    if (txtBoxDeviceIP3.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtBoxDeviceIP3.Text) < 0 || Convert.ToByte(txtBoxDeviceIP3.Text) > 254)
                        {
                            show_error = true;
                            MessageBox.Show("IP address can be 0 thru 254 or blank");
                        }
                    }

                    if (txtGateWay3.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtGateWay3.Text) < 0 || Convert.ToByte(txtGateWay3.Text) > 254)
                        {
                            show_error = true;
                            MessageBox.Show("GateWay address can only be 0 thru 254 or blank");
                        }
                    }

                    if (txtGateWay2.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtGateWay2.Text) < 0 || Convert.ToByte(txtGateWay2.Text) > 254)
                        {
                            show_error = true;
                            MessageBox.Show("GateWay address can only be 0 thru 254 or blank");
                        }
                    }

                    if (txtGateWay1.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtGateWay1.Text) < 0 || Convert.ToByte(txtGateWay1.Text) > 254)
                        {
                            show_error = true;
                            MessageBox.Show("GateWay address can only be 0 thru 254 or blank");
                        }
                    }

                    if (txtGateWay0.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtGateWay0.Text) < 0 || Convert.ToByte(txtGateWay0.Text) > 254)
                        {
                            show_error = true;
                            MessageBox.Show("GateWay address can only be 0 thru 254 or blank");
                        }
                    }

                    if (txtSubnetMask3.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtSubnetMask3.Text) < 0 || Convert.ToByte(txtSubnetMask3.Text) > 255)
                        {
                            show_error = true;
                            MessageBox.Show("Subnet Mask can only be 0 thru 255 or blank");
                        }
                    }

                    if (txtSubnetMask2.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtSubnetMask2.Text) < 0 || Convert.ToByte(txtSubnetMask2.Text) > 255)
                        {
                            show_error = true;
                            MessageBox.Show("Subnet Mask can only be 0 thru 255 or blank");
                        }
                    }

                    if (txtSubnetMask1.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtSubnetMask1.Text) < 0 || Convert.ToByte(txtSubnetMask1.Text) > 255)
                        {
                            show_error = true;
                            MessageBox.Show("Subnet Mask can only be 0 thru 255 or blank");
                        }
                    }

                    if (txtSubnetMask0.Text.Trim() != "")
                    {
                        if (Convert.ToByte(txtSubnetMask0.Text) < 0 || Convert.ToByte(txtSubnetMask0.Text) > 255)
                        {
                            show_error = true;
                            MessageBox.Show("Subnet Mask can only be 0 thru 255 or blank");
                        }
                    }


                    
                }
                catch (Exception)
                {
                    // Any conversion failure ends the click at once, so the boxes after the
                    // failing one are not checked.
                    show_error = true;
                    MessageBox.Show("Invalid Numeric Value");
                    return;
                }

                if (show_error)
                    return;

                // The arrays use different orders. nwkDeviceId runs from the fourth octet (index
                // 0) to the first (index 3), while subnetMask and gateWay run from first to
                // fourth. DownloadIPConfiguration receives them in this order.
                String[] nwkDeviceId = new String[4];
                nwkDeviceId[0] = txtBoxDeviceIP0.Text.ToUpper().Trim();
                nwkDeviceId[1] = txtBoxDeviceIP1.Text.ToUpper().Trim();
                nwkDeviceId[2] = txtBoxDeviceIP2.Text.ToUpper().Trim();
                nwkDeviceId[3] = txtBoxDeviceIP3.Text.ToUpper().Trim();

                String[] subnetMask = new String[4];
                // A blank octet becomes "n", so each of the four positions always carries a value.
                subnetMask[0] = txtSubnetMask3.Text.ToUpper().Trim().Length > 0 ? txtSubnetMask3.Text.ToUpper().Trim() : "n";
                subnetMask[1] = txtSubnetMask2.Text.ToUpper().Trim().Length > 0 ? txtSubnetMask2.Text.ToUpper().Trim() : "n";
                subnetMask[2] = txtSubnetMask1.Text.ToUpper().Trim().Length > 0 ? txtSubnetMask1.Text.ToUpper().Trim() : "n";
                subnetMask[3] = txtSubnetMask0.Text.ToUpper().Trim().Length > 0 ? txtSubnetMask0.Text.ToUpper().Trim() : "n";

                String[] gateWay = new String[4];
                gateWay[0] = txtGateWay3.Text.ToUpper().Trim().Length > 0 ? txtGateWay3.Text.ToUpper().Trim() : "n";
                gateWay[1] = txtGateWay2.Text.ToUpper().Trim().Length > 0 ? txtGateWay2.Text.ToUpper().Trim() : "n";
                gateWay[2] = txtGateWay1.Text.ToUpper().Trim().Length > 0 ? txtGateWay1.Text.ToUpper().Trim() : "n";
                gateWay[3] = txtGateWay0.Text.ToUpper().Trim().Length > 0 ? txtGateWay0.Text.ToUpper().Trim() : "n";

                String failedDevices = String.Empty;
                String completedDevices = String.Empty;
                String oldFirmwareDevices = String.Empty;

                // Progress shows on the main window's bar: the maximum is the device count, and
                // every pass adds one, skipped devices included.
                Form1.CurrentInstance.ScanProgressBar.Value = 0;
                Form1.CurrentInstance.ScanProgressBar.Maximum = nwkSelectDevices.Length;

                for(int i = 0; i < nwkSelectDevices.Length; i++)
                {
                    // With a fourth octet of 2XX, a device whose DeviceId is over 54 is sent
                    // nothing and appears in none of the summary lists; for ID 60 the message
                    // names device 60.
                    if (nwkDeviceId[0] == "2XX" && nwkSelectDevices[i].DeviceId > 54)
                    {
                        MessageBox.Show("Device " + nwkSelectDevices[i].DeviceId.ToString() + " Skipped update because of invalid address combination", "Deploy3G");
                    }
                    else if (!Form1.nwkInstance.DownloadIPConfiguration(nwkSelectDevices[i], nwkDeviceId, subnetMask, gateWay))
                    {
                        // A failed download is listed under old firmware when the device reports
                        // below 6.28, otherwise under errors. Firmware is not checked before the
                        // attempt.
                        if (Convert.ToSingle(nwkSelectDevices[i].firmwareVersion, CultureInfo.InvariantCulture) < 6.28)
                        {
                            oldFirmwareDevices += nwkSelectDevices[i].DeviceId + ", ";
                        }
                        else
                        {
                            failedDevices += nwkSelectDevices[i].DeviceId + ", ";
                        }
                    }
                    else
                    {
                        completedDevices += nwkSelectDevices[i].DeviceId + ", ";
                    }

                    Form1.CurrentInstance.ScanProgressBar.Increment(1);
                }

                // Each list keeps its trailing ", ", and the completed heading is shown even when
                // no device succeeded.
                String combMessage = "Download Completed on the following devices: \n" + completedDevices;

                if (!String.IsNullOrEmpty(failedDevices))
                {
                    combMessage += "\n\nDownload Errors on the folowing devices: \n" + failedDevices;
                }

                if(!String.IsNullOrEmpty(oldFirmwareDevices))
                {
                    combMessage += "\n\nFirmware 6.28 or newer required to download network mask and gateway data on the following devices: \n" + oldFirmwareDevices;
                }

                MessageBox.Show(combMessage, "Download Summary",MessageBoxButtons.OK);

                // Closes after the summary, whatever the outcome.
                Close(); //Close the Window
                return;
            }

            try
            {
                // Single-device checks: the fourth octet is limited to 0..249, the other IP octets
                // to 0..254, gateway octets to 0..254 and mask octets to 0..255, and mask and
                // gateway are required. A blank IP box makes Convert.ToByte throw and ends in
                // "Invalid Numeric Value".
                if (Convert.ToByte(txtBoxDeviceIP0.Text) < 0 || Convert.ToByte(txtBoxDeviceIP0.Text) > 249)
                {
                    show_error = true;
                    MessageBox.Show("Fourth octet can be 1 thru 249");
                }


                if (Convert.ToByte(txtBoxDeviceIP1.Text) < 0 || Convert.ToByte(txtBoxDeviceIP1.Text) > 254)
                {
                    show_error = true;
                    MessageBox.Show("IP address can be 0 thru 254");
                }

                if (Convert.ToByte(txtBoxDeviceIP2.Text) < 0 || Convert.ToByte(txtBoxDeviceIP2.Text) > 254)
                {
                    show_error = true;
                    MessageBox.Show("IP address can be 0 thru 254");
                }

                if (Convert.ToByte(txtBoxDeviceIP3.Text) < 0 || Convert.ToByte(txtBoxDeviceIP3.Text) > 254)
                {
                    show_error = true;
                    MessageBox.Show("IP address can be 0 thru 254");
                }

                // The blank test comes first, so a blank box gives the range message instead of
                // the numeric error.
                if (txtGateWay3.Text.Trim() == "" || Convert.ToByte(txtGateWay3.Text) < 0 || Convert.ToByte(txtGateWay3.Text) > 254)
                {
                    show_error = true;
                    MessageBox.Show("GateWay address can only be 0 thru 254");
                }

                if (txtGateWay2.Text.Trim() == "" || Convert.ToByte(txtGateWay2.Text) < 0 || Convert.ToByte(txtGateWay2.Text) > 254)
                {
                    show_error = true;
                    MessageBox.Show("GateWay address can only be 0 thru 254");
                }

                if (txtGateWay1.Text.Trim() == "" || Convert.ToByte(txtGateWay1.Text) < 0 || Convert.ToByte(txtGateWay1.Text) > 254)
                {
                    show_error = true;
                    MessageBox.Show("GateWay address can only be 0 thru 254");
                }

                if (txtGateWay0.Text.Trim() == "" || Convert.ToByte(txtGateWay0.Text) < 0 || Convert.ToByte(txtGateWay0.Text) > 254)
                {
                    show_error = true;
                    MessageBox.Show("GateWay address can only be 0 thru 254");
                }

                if (txtSubnetMask3.Text.Trim() == "" || Convert.ToByte(txtSubnetMask3.Text) < 0 || Convert.ToByte(txtSubnetMask3.Text) > 255)
                {
                    show_error = true;
                    MessageBox.Show("Subnet Mask can only be 0 thru 255");
                }

                if (txtSubnetMask2.Text.Trim() == "" || Convert.ToByte(txtSubnetMask2.Text) < 0 || Convert.ToByte(txtSubnetMask2.Text) > 255)
                {
                    show_error = true;
                    MessageBox.Show("Subnet Mask can only be 0 thru 255");
                }

                if (txtSubnetMask1.Text.Trim() == "" || Convert.ToByte(txtSubnetMask1.Text) < 0 || Convert.ToByte(txtSubnetMask1.Text) > 255)
                {
                    show_error = true;
                    MessageBox.Show("Subnet Mask can only be 0 thru 255");
                }

                if (txtSubnetMask0.Text.Trim() == "" || Convert.ToByte(txtSubnetMask0.Text) < 0 || Convert.ToByte(txtSubnetMask0.Text) > 255)
                {
                    show_error = true;
                    MessageBox.Show("Subnet Mask can only be 0 thru 255");
                }

                // CW:15 is converted as Int16, so "-1" and "256" reach the range message while
                // "40000" throws and gives the numeric error.
                if (Convert.ToInt16(txtCW15.Text) < 0 || Convert.ToInt16(txtCW15.Text) > 255)
                {
                    show_error = true;
                    MessageBox.Show("CW:15 valid range is 0..255");
                }           

                // UpStream and DownStream accept None, +One or -One in any case, or a number from
                // 1 to 250; "0" and "251" are refused.
                if ( !(txtBxUpStream.Text.ToUpper() == "NONE" || txtBxUpStream.Text.ToUpper() == "+ONE" || txtBxUpStream.Text.ToUpper() == "-ONE"))
                {
                    if (Convert.ToInt16(txtBxUpStream.Text) <= 0 || Convert.ToInt16(txtBxUpStream.Text) >= 251)
                    {
                        show_error = true;
                        MessageBox.Show("UpStream address can be either 'None' or 1-250");
                    }
                }

                if ( !(txtBxDownStream.Text.ToUpper() == "NONE" || txtBxDownStream.Text.ToUpper() == "+ONE" || txtBxDownStream.Text.ToUpper() == "-ONE"))
                {
                    if (Convert.ToInt16(txtBxDownStream.Text) <= 0 || Convert.ToInt16(txtBxDownStream.Text) >= 251)
                    {
                        show_error = true;
                        MessageBox.Show("Down Stream address can be either 'None' or 1-250");
                    }
                }

                // Merge, left and right branch and Host ID accept only None or 1 to 250; +One and
                // -One fail the Int16 conversion here and give the numeric error.
                if ( !(txtBxMergeBranch.Text.ToUpper() == "NONE"))
                {
                    if (Convert.ToInt16(txtBxMergeBranch.Text) <= 0 || Convert.ToInt16(txtBxMergeBranch.Text) >= 251)
                    {
                        show_error = true;
                        MessageBox.Show("Merge Branch  can be either 'None' or 1-250");
                    }
                }

                if ( !(txtBxDivertLBranch.Text.ToUpper() == "NONE"))
                {
                    if (Convert.ToInt16(txtBxDivertLBranch.Text) <= 0 || Convert.ToInt16(txtBxDivertLBranch.Text) >= 251)
                    {
                        show_error = true;
                        MessageBox.Show("Left Branch  can be either 'None' or 1-250");
                    }
                }

                if ( !(txtBxDivertRBranch.Text.ToUpper() == "NONE"))
                {
                    if (Convert.ToInt16(txtBxDivertRBranch.Text) <= 0 || Convert.ToInt16(txtBxDivertRBranch.Text) >= 251)
                    {
                        show_error = true;
                        MessageBox.Show("Right Branch  can be either 'None' or 1-250");
                    }
                }

                if ( !(txtBxHostID.Text.ToUpper() == "NONE"))
                {
                    if (Convert.ToInt16(txtBxHostID.Text) <= 0 || Convert.ToInt16(txtBxHostID.Text) >= 251)
                    {
                        show_error = true;
                        MessageBox.Show("Host ID can be either 'None' or 1-250");
                    }
                }
            }
            catch (Exception)
            {
                show_error = true;
                MessageBox.Show("Invalid Numeric Value");
                return;
            }

            if (show_error)
                return;
                
            // Built from the boxes. NetworkIP joins only the first three octets, for example
            // "192.168.1", while the fourth goes into DeviceID; mask and gateway keep all four.
            currDeviceConfig = new DeviceConfiguration();
            currDeviceConfig.DeviceID = txtBoxDeviceIP0.Text;
            currDeviceConfig.DivertLBranch = txtBxDivertLBranch.Text;
            currDeviceConfig.DivertRBranch = txtBxDivertRBranch.Text;
            currDeviceConfig.DownStream = txtBxDownStream.Text;
            currDeviceConfig.HostID = txtBxHostID.Text;
            currDeviceConfig.MergeBranch = txtBxMergeBranch.Text;
            currDeviceConfig.NetworkIP = txtBoxDeviceIP3.Text + "." + txtBoxDeviceIP2.Text + "." + txtBoxDeviceIP1.Text;
            currDeviceConfig.NetworkMask = txtSubnetMask3.Text + "." + txtSubnetMask2.Text + "." + txtSubnetMask1.Text + "." + txtSubnetMask0.Text;
            currDeviceConfig.NetworkGateWay = txtGateWay3.Text + "." + txtGateWay2.Text + "." + txtGateWay1.Text + "." + txtGateWay0.Text;
            currDeviceConfig.UpStream=txtBxUpStream.Text;
            currDeviceConfig.CB14 = (cbCB14.Checked)?"true":"false";
            currDeviceConfig.CW15 = txtCW15.Text;
            currDeviceConfig.NetworkIO = (chkboxRemoteIO.Checked) ? "true" : "false";
            
            // In this form, the wrapper is used only when a download must start an empty project
            // list.
            Device device = new Device();
            device.Configuration = currDeviceConfig;
            device.LadderProgramFileName = "";


            if (configurationState == MODIFY_DEVICE_CONFIGURATION)
            {
                // A new ID that another project device already has is refused, so no two devices
                // share an ID.
                for (int k = 0; k < activeProject.DeviceList.Length; k++)
                    if (k != deviceIndex && Convert.ToInt16(activeProject.DeviceList[k].Configuration.DeviceID) == Convert.ToInt16(currDeviceConfig.DeviceID))
                    {
                        MessageBox.Show("Device No." + currDeviceConfig.DeviceID + " already exists.");
                        return;
                    }
                // Only Configuration is replaced, so the existing Device and its
                // LadderProgramFileName stay in place.
                activeProject.DeviceList[deviceIndex].Configuration = currDeviceConfig;
                Form1.isProjectModified = true;
            }
            else if (configurationState == ADD_DEVICE)
            {
                // Single add: start and end are the same ID, so the loop below runs once. The
                // fourth octet was already limited to 0..249 above.
                start =Convert.ToByte(txtBoxDeviceIP0.Text);
                end = start;

                if (!string.IsNullOrEmpty(txtBoxDeviceIPRange.Text))
                {
                    // The range end is checked as an Int32 first, because Convert.ToByte on text
                    // that is not a number from 0 to 255 throws here, outside any try block.
                    if (!int.TryParse(txtBoxDeviceIPRange.Text, out int rangeEnd) || rangeEnd < 0 || Convert.ToInt32(txtBoxDeviceIP0.Text) > 254 || rangeEnd > 254)
                    {
                        MessageBox.Show("IP address range must be from 0 to 254");
                        show_error = true;
                    }
                    else
                    {
                        start = Convert.ToByte(txtBoxDeviceIP0.Text);
                        // Start 10 with a range end of 12 adds IDs 10, 11 and 12.
                        end = Convert.ToByte(txtBoxDeviceIPRange.Text);

                        // A range needs end greater than start, so "10 to 10" is refused.
                        if (end - start <= 0 )
                        {
                            MessageBox.Show("IPaddress start greater than IP address end");
                            show_error = true;
                        }
                    }
                }

                // After a range error nothing is added, as after the other errors.
                if (show_error)
                    return;

                // Each ID gets its own DeviceConfiguration carrying the shared box values, so
                // devices in a range differ only in DeviceID.
                for (int i = start; i <= end; i++)
                {
                    bool skip = false;
                    DeviceConfiguration deviceConfig = new DeviceConfiguration();
                    deviceConfig.DeviceID = i.ToString();
                    deviceConfig.DivertLBranch = txtBxDivertLBranch.Text;
                    deviceConfig.DivertRBranch = txtBxDivertRBranch.Text;
                    deviceConfig.DownStream = txtBxDownStream.Text;
                    deviceConfig.HostID = txtBxHostID.Text;
                    deviceConfig.MergeBranch = txtBxMergeBranch.Text;
                    deviceConfig.NetworkIP = txtBoxDeviceIP3.Text + "." + txtBoxDeviceIP2.Text + "." + txtBoxDeviceIP1.Text;
                    deviceConfig.NetworkMask = txtSubnetMask3.Text + "." + txtSubnetMask2.Text + "." + txtSubnetMask1.Text + "." + txtSubnetMask0.Text;
                    deviceConfig.NetworkGateWay = txtGateWay3.Text + "." + txtGateWay2.Text + "." + txtGateWay1.Text + "." + txtGateWay0.Text;
                    deviceConfig.UpStream = txtBxUpStream.Text;
                    deviceConfig.NetworkIO = (chkboxRemoteIO.Checked) ? "true" : "false";
                    deviceConfig.CB14 = (cbCB14.Checked) ? "true" : "false";
                    deviceConfig.CW15 = txtCW15.Text;

                    Device tmp_device = new Device();
                    tmp_device.Configuration = deviceConfig;
                    tmp_device.LadderProgramFileName = "";
                    // When the project has no devices yet, the first device is stored here and
                    // marks the project modified. Later IDs in a range take the else branch,
                    // because DeviceList is no longer null.
                    if (activeProject.DeviceList == null)
                    {
                        activeProject.DeviceList = new Device[] { tmp_device };
                        Form1.isProjectModified = true;
                    }
                    else
                    {
                        // The foreach walks the array as it was when the loop began, so removing
                        // an entry and reassigning DeviceList inside it doesn't disturb the walk.
                        foreach (Device device_ in activeProject.DeviceList)
                        {
                            // Exact string match: an existing "010" does not match ID 10, unlike
                            // the Int16 comparison in modify mode.
                            if (i.ToString() == device_.Configuration.DeviceID)
                            {
                                // Yes removes the old entry, and the new device is appended below.
                                // An overwritten device therefore moves to the end of the list,
                                // with an empty ladder program file name.
                                if (MessageBox.Show("Device No."+ i + " already exists.\nOverwrite with new?", "Overwrite Device", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                                {
                                    List<Device> deviceList = activeProject.DeviceList.ToList<Device>();
                                    deviceList.Remove(device_);
                                    activeProject.DeviceList = deviceList.ToArray();
                                }
                                else
                                {
                                    // No keeps the old entry, and the range goes on with the next
                                    // ID.
                                    skip = true;
                                    break;
                                }
                            }
                                
                        }

                        if(!skip)
                        {
                            tmp_device.LadderProgramFileName = "";
                            if (activeProject.DeviceList == null)
                                activeProject.DeviceList = new Device[] { tmp_device };
                            else
                            {
                                List<Device> deviceList = activeProject.DeviceList.ToList<Device>();
                                deviceList.Add(tmp_device);
                                activeProject.DeviceList = deviceList.ToArray();
                            }

                            Form1.isProjectModified = true;

                            // Without a range the loop would end here anyway, since start equals
                            // end.
                            if (System.String.IsNullOrEmpty(txtBoxDeviceIPRange.Text))
                                break;
                        }
                       
                    }
                }
            }
            else if (configurationState == EDIT_DOWNLOAD_DEVICE_CONFIGURATION)
            {
                // Sends to the device addressed by ModifyDevice, not by the DeviceID typed in the
                // box; the cast keeps only the low byte.
                if (Form1.nwkInstance.DownloadConfiguration(currDeviceConfig, (byte)ModifyDevice) == true)
                {
                    MessageBox.Show("Configuration is successfully downloaded to device " + ModifyDevice);
                    // The project is offered the change only when the fourth octet was left at the
                    // target ID; a changed ID updates the device but not the project.
                    if( activeProject != null  && Convert.ToInt16(currDeviceConfig.DeviceID) == ModifyDevice)
                    {
                        if(MessageBox.Show("Do you want to make the changes in the project as well?","Edit Device Configuration", MessageBoxButtons.YesNo, MessageBoxIcon.Question)==DialogResult.Yes)
                        {
                            // An empty project gets the new device first; the search below then
                            // finds it and sets its configuration again.
                            if (activeProject.DeviceList == null)
                            {
                                Form1.isProjectModified = true;
                                activeProject.DeviceList = new Device[] { device };
                            }
                            deviceIndex = 0;
                            while (activeProject.DeviceList != null && deviceIndex < activeProject.DeviceList.Length)
                            {
                                if (Convert.ToInt16(activeProject.DeviceList[deviceIndex].Configuration.DeviceID) == ModifyDevice)
                                {
                                    Form1.isProjectModified = true;
                                    activeProject.DeviceList[deviceIndex].Configuration = currDeviceConfig;
                                    break;
                                }
                                deviceIndex++;
                            }
                            // Refreshes the main window's device list even when no project device
                            // matched.
                            Form1.CurrentInstance.UpdateListViewProjectDevices();
                        }                        
                    }
                }
                else
                {
                    MessageBox.Show("Configuration download error. Please check if the device is online and retry");
                }
            }

            // Every path that reaches this line closes the dialog, including a failed download.
            Close(); //Close the Window
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close(); //Close the Window
        }

        /// <summary>
        /// Flips the range box and the "to" label on every change. The designer starts them hidden
        /// and disabled, so they show exactly while the box is checked.
        /// </summary>
        private void addMultiCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            toLabel.Visible = !toLabel.Visible; //toggle visibility
            txtBoxDeviceIPRange.Enabled = !txtBoxDeviceIPRange.Enabled;
            txtBoxDeviceIPRange.Visible = !txtBoxDeviceIPRange.Visible;  //toggle visibility

        }

        private void groupBox1_Enter(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Only true has an effect: it hides and disables the "Add Multiple" box; false leaves it
        /// as it is.
        /// </summary>
        public void DisableAddMultiple(bool value)
        {
            if (value)
            {
                addMultiCheckBox.Visible = false;
                addMultiCheckBox.Enabled = false;
            }
        }
    }
}
