/*
 * Runs the main window. It keeps one project, made of devices and a library of ladder programs, in
 * static fields, reads and writes it as XML, and drives units on the network through the shared
 * nwkInstance. Project actions edit activeProject, set isProjectModified, then rebuild the project
 * lists from it; ConfirmSave guards New, Open and closing while changes are unsaved. Network
 * actions start from ScanNetwork, which fills nwklistViewDevices. Each network list item's Tag is
 * an index into that array, so Download, Sync, Configure, Properties and the mode buttons all
 * reach the scanned entries through it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Deploy3G
{
    /// <summary>
    /// The main window: the active project with its devices and ladder programs, and the units
    /// found on the network.
    /// </summary>
    public partial class Form1 : Form
    {
        public static NetworkInterface nwkInstance = new NetworkInterface();
        public static ProjectConfiguration activeProject;
        public static String activeProjectPath;
        public static bool isProjectModified;
        /// <summary>
        /// Number of entries of nwklistViewDevices filled by the last scan; ScanNetwork resets it
        /// to zero and reads it afterwards to build the network list.
        /// </summary>
        public static int nwklistViewLastAddedDeviceCounter;
        /// <summary>
        /// Set to the most recently constructed window.
        /// </summary>
        public static Form1 CurrentInstance;
        /// <summary>
        /// Open property windows, searched by device ID so that a second Properties click brings an
        /// existing window forward instead of opening another.
        /// </summary>
        public static List<DevicePropertiesForm> propertiesList = new List<DevicePropertiesForm>();

        /// <summary>
        /// The units a scan found; the first nwklistViewLastAddedDeviceCounter entries are used.
        /// </summary>
        public DeviceLocation[] nwklistViewDevices = new DeviceLocation[254];

        /// <summary>
        /// One serializer serves both loading and saving, so the file format is exactly the XML
        /// shape of ProjectConfiguration.
        /// </summary>
        XmlSerializer xs = new XmlSerializer(typeof(ProjectConfiguration));
        const string ProjectFileFilter = "Deploy3G project (*.xml)|*.xml|All files (*.*)|*.*";

        /// <summary>
        /// hostIP is the address to start on; null takes the first IPv4 address of this machine.
        /// </summary>
        public Form1(string hostIP)
        {
            InitializeComponent();
            CurrentInstance = this;
            // A blank project is in place before anything else reads activeProject.
            NewProject();

            // Only IPv4 addresses are offered as host addresses; other address families from the
            // list are skipped.
            foreach (IPAddress address in nwkInstance.getNetworkList())
                if (address.AddressFamily == AddressFamily.InterNetwork)
                    cboxHostIP.Items.Add(address.ToString());

            // With no address given and none found, the loopback address is used so SetHostIP
            // still has one to try.
            if (hostIP == null)
                hostIP = (cboxHostIP.Items.Count > 0) ? (string)cboxHostIP.Items[0] : "127.0.0.1";
            cboxHostIP.Text = hostIP;
            // Called directly so the network is set up at start without waiting for the user to
            // touch the box.
            SetHostIP();
        }

        #region Project

        public void NewProject()
        {
            // Clearing the path makes the next plain Save ask for a file name.
            activeProject = new ProjectConfiguration();
            activeProjectPath = null;
            isProjectModified = false;
            UpdateListViewProjectDevices();
            UpdateLadderLibraryList();
        }

        public void OpenProject(string path)
        {
            // activeProject and the path are replaced only after deserialisation succeeds, so a
            // file that fails to read leaves the current project untouched.
            using (StreamReader reader = new StreamReader(path))
                activeProject = (ProjectConfiguration)xs.Deserialize(reader);
            activeProjectPath = path;
            isProjectModified = false;
            UpdateListViewProjectDevices();
            UpdateLadderLibraryList();
        }

        public void SaveProject(string path)
        {
            // The writer is disposed, and so flushed, before the flags change; if serialisation
            // throws, the project stays marked modified and keeps its old path.
            using (StreamWriter writer = new StreamWriter(path))
                xs.Serialize(writer, activeProject);
            activeProjectPath = path;
            isProjectModified = false;
            UpdateTitle();
        }

        /// <summary>
        /// Saves to the project's file, asking for one when it has none or askPath is set.
        /// Returns false when the user cancels.
        /// </summary>
        bool SaveProjectAs(bool askPath)
        {
            string path = activeProjectPath;
            // Example: Save on a new project has no path, so it asks like Save As; Save on an
            // opened project writes straight back to its file.
            if (askPath || path == null)
            {
                SaveFileDialog dialog = new SaveFileDialog();
                dialog.Filter = ProjectFileFilter;
                if (dialog.ShowDialog() != DialogResult.OK)
                    return false;
                path = dialog.FileName;
            }
            SaveProject(path);
            return true;
        }

        /// <summary>
        /// While the project is modified, asks whether to save it first. Returns false when the
        /// user cancels.
        /// </summary>
        bool ConfirmSave()
        {
            if (!isProjectModified)
                return true;
            DialogResult result = MessageBox.Show("Save changes to the project?", "Deploy3G", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            if (result == DialogResult.Cancel)
                return false;
            // Yes saves to the existing file or asks for one; if that save dialog is cancelled,
            // the whole action is cancelled too, as if Cancel had been pressed.
            return result == DialogResult.No || SaveProjectAs(false);
        }

        void UpdateTitle()
        {
            Text = "Deploy3G - " + (activeProjectPath == null ? "New Project" : Path.GetFileName(activeProjectPath));
        }

        public void UpdateListViewProjectDevices()
        {
            // The list is rebuilt from scratch, and each item's Tag holds the Device itself, which
            // Edit and Assign change in place.
            listViewProjectDevices.Items.Clear();
            if (activeProject.DeviceList != null)
            {
                foreach (Device device in activeProject.DeviceList)
                {
                    ListViewItem item = new ListViewItem(device.Configuration.DeviceID);
                    item.SubItems.Add(device.Configuration.NetworkIP + "." + device.Configuration.DeviceID);
                    item.SubItems.Add(device.LadderProgramFileName);
                    item.Tag = device;
                    listViewProjectDevices.Items.Add(item);
                }
            }
            UpdateTitle();
        }

        void UpdateLadderLibraryList()
        {
            lstLadderPrograms.Items.Clear();
            // A project without a library simply shows an empty list.
            if (activeProject.LadderLibrary != null)
                foreach (LadderProgram program in activeProject.LadderLibrary)
                    lstLadderPrograms.Items.Add(program.ProgramName);
        }

        /// <summary>
        /// Reads a ladder file into the library under its file name, replacing the code of a
        /// program of the same name.
        /// </summary>
        public void ImportLadderProgram(string file)
        {
            LadderProgram program = new LadderProgram();
            // Only the file name is kept, so files of the same name from different folders count
            // as one program.
            program.ProgramName = Path.GetFileName(file);
            program.Code = File.ReadAllText(file);

            // A null library is treated as empty; the array is copied to a list, edited, and
            // written back as a new array.
            List<LadderProgram> library = (activeProject.LadderLibrary ?? new LadderProgram[0]).ToList();
            int index = library.FindIndex(p => p.ProgramName == program.ProgramName);
            // A match replaces only Code on the existing entry, so it keeps its place in the
            // library.
            if (index >= 0)
                library[index].Code = program.Code;
            else
                library.Add(program);
            activeProject.LadderLibrary = library.ToArray();
            isProjectModified = true;
            UpdateLadderLibraryList();
        }

        private void newToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (ConfirmSave())
                NewProject();
        }

        private void openToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The save question comes before the file dialog, so cancelling it leaves the current
            // project open.
            if (!ConfirmSave())
                return;
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.Filter = ProjectFileFilter;
            if (dialog.ShowDialog() == DialogResult.OK)
                OpenProject(dialog.FileName);
        }

        private void saveToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveProjectAs(false);
        }

        private void saveAsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SaveProjectAs(true);
        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            Close();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Cancel is set before the base call so FormClosing handlers and the closing itself
            // see it.
            if (!ConfirmSave())
                e.Cancel = true;
            base.OnFormClosing(e);
        }

        private void btnAddDevice_Click(object sender, EventArgs e)
        {
            // The dialog edits the project directly; the list is rebuilt only when it reports
            // Updated.
            DeviceClass dialog = new DeviceClass(activeProject, activeProjectPath);
            dialog.ShowDialog();
            if (dialog.Updated)
                UpdateListViewProjectDevices();
        }

        private void btnEditDevice_Click(object sender, EventArgs e)
        {
            if (listViewProjectDevices.SelectedItems.Count == 0)
                return;
            Device device = (Device)listViewProjectDevices.SelectedItems[0].Tag;
            // DeviceID is held as text and converted to a short for the dialog.
            DeviceClass dialog = new DeviceClass(activeProject, activeProjectPath, Convert.ToInt16(device.Configuration.DeviceID));
            dialog.DisableAddMultiple(true);
            dialog.ShowDialog();
            if (dialog.Updated)
                UpdateListViewProjectDevices();
        }

        private void btnImport_Click(object sender, EventArgs e)
        {
            OpenFileDialog dialog = new OpenFileDialog();
            if (dialog.ShowDialog() == DialogResult.OK)
                ImportLadderProgram(dialog.FileName);
        }

        private void btnAssign_Click(object sender, EventArgs e)
        {
            // Nothing happens without a selected program; with no devices selected the list is
            // rebuilt but the project is not marked modified.
            if (lstLadderPrograms.SelectedItem == null)
                return;
            foreach (ListViewItem item in listViewProjectDevices.SelectedItems)
            {
                ((Device)item.Tag).LadderProgramFileName = (string)lstLadderPrograms.SelectedItem;
                isProjectModified = true;
            }
            UpdateListViewProjectDevices();
        }

        private void btnExport_Click(object sender, EventArgs e)
        {
            // A null library gives an empty list; otherwise the dialog gets a new list over the
            // library entries.
            new LadderProgramList((activeProject.LadderLibrary ?? new LadderProgram[0]).ToList()).ShowDialog();
        }

        #endregion

        #region Network

        void SetHostIP()
        {
            string address = cboxHostIP.Text.Trim();
            // Skips re-initialising when the address in use already matches, so
            // SelectedIndexChanged followed by Validated for the same value sets up the network
            // only once.
            if (NetworkInterface.hostIP != null && NetworkInterface.hostIP.ToString() == address)
                return;
            try
            {
                nwkInstance.initalizeNetworkConfiguration(address);
            }
            catch (Exception ex)
            {
                // A failure is reported and not rethrown, so a badly typed address does not stop
                // the form.
                MessageBox.Show("Unable to use host address " + address + ": " + ex.Message, "Deploy3G");
            }
        }

        private void cboxHostIP_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetHostIP();
        }

        private void cboxHostIP_Validated(object sender, EventArgs e)
        {
            SetHostIP();
        }

        /// <summary>
        /// Asks every ID from 1 to 254 for its checksum and collects the units that answer.
        /// </summary>
        public void ScanNetwork()
        {
            // A fresh array replaces the old one, which is why the network list is cleared and
            // rebuilt below rather than updated.
            nwklistViewDevices = new DeviceLocation[254];
            nwklistViewLastAddedDeviceCounter = 0;
            ScanProgressBar.Maximum = 254;
            // Each ID is queried and replies are checked straight away on the UI thread, so the
            // window is blocked for the whole scan; the bar advances one step per ID up to its
            // Maximum of 254.
            for (int id = 1; id <= 254; id++)
            {
                nwkInstance.queryCheckSum((byte)id);
                nwkInstance.checkForNewDevice(nwklistViewDevices);
                ScanProgressBar.Value = id;
            }

            // The firmware of each new unit is asked for as it is found, so its reply comes late.
            DateTime until = DateTime.Now.AddMilliseconds(500);
            // This tail adds about half a second of polling, roughly 50 rounds with 10 ms pauses.
            while (DateTime.Now < until)
            {
                nwkInstance.checkForNewDevice(nwklistViewDevices);
                System.Threading.Thread.Sleep(10);
            }

            listViewNetworkDevices.Items.Clear();
            // Tag holds the array index rather than the entry, so later changes to
            // nwklistViewDevices[i] show up through UpdateNetworkItem.
            for (int i = 0; i < nwklistViewLastAddedDeviceCounter; i++)
            {
                ListViewItem item = new ListViewItem();
                item.Tag = i;
                listViewNetworkDevices.Items.Add(item);
                UpdateNetworkItem(item);
            }
        }

        void UpdateNetworkItem(ListViewItem item)
        {
            DeviceLocation device = nwklistViewDevices[(int)item.Tag];
            // A unit in program mode gets a second text line and red text; otherwise the normal
            // window text colour is restored.
            item.Text = device.DisplayText + (device.programMode ? "\nProgram mode" : "");
            item.ForeColor = device.programMode ? Color.Red : SystemColors.WindowText;
        }

        public DeviceLocation[] SelectedNetworkDevices()
        {
            // Selected units in list order, each read through its item's index into
            // nwklistViewDevices.
            return listViewNetworkDevices.SelectedItems.Cast<ListViewItem>().Select(item => nwklistViewDevices[(int)item.Tag]).ToArray();
        }

        /// <summary>
        /// Downloads each selected unit's assigned program; in sync mode a unit whose program
        /// already matches is left as it is.
        /// </summary>
        public void DownloadToSelected(bool SyncMode)
        {
            string done = "";
            foreach (ListViewItem item in listViewNetworkDevices.SelectedItems)
            {
                int i = (int)item.Tag;
                byte id = (byte)nwklistViewDevices[i].DeviceId;
                // A false return skips the unit: no checksum query, no list update, and it is not
                // named in the report.
                if (!nwkInstance.dowloadLadderProgram(id, SyncMode))
                    continue;

                nwkInstance.queryCheckSum(id);
                string checkSum = "";
                // Waits up to 50 tries of 10 ms, about half a second, for the new checksum; if
                // none arrives the previous value is kept.
                for (int tries = 0; tries < 50 && checkSum == ""; tries++)
                {
                    System.Threading.Thread.Sleep(10);
                    checkSum = nwkInstance.recveCheckSum(id);
                }
                if (checkSum != "")
                    nwklistViewDevices[i].checkSum = checkSum;
                // After a download the unit is recorded as out of program mode.
                nwklistViewDevices[i].programMode = false;
                UpdateNetworkItem(item);
                // IDs build up as "3, 7, " with a trailing separator; the message appears only
                // when at least one unit was downloaded.
                done += id + ", ";
            }
            if (done != "")
                MessageBox.Show("Download completed on the following devices: \n" + done, "Deploy3G");
        }

        private void btnScan_Click(object sender, EventArgs e)
        {
            ScanNetwork();
        }

        private void btnDownload_Click(object sender, EventArgs e)
        {
            DownloadToSelected(false);
        }

        private void btnSync_Click(object sender, EventArgs e)
        {
            DownloadToSelected(true);
        }

        private void btnConfigure_Click(object sender, EventArgs e)
        {
            DeviceLocation[] selected = SelectedNetworkDevices();
            if (selected.Length == 0)
                return;
            // Configuration is read from the first selected unit only, though the whole selection
            // is passed on; a null reply ends the action without a message.
            DeviceConfiguration config = nwkInstance.getDeviceConfiguration((byte)selected[0].DeviceId);
            if (config == null)
                return;
            DeviceClass dialog = new DeviceClass(activeProject, activeProjectPath, config, selected[0].DeviceId, selected);
            dialog.DisableAddMultiple(true);
            dialog.ShowDialog();
        }

        private void btnProperties_Click(object sender, EventArgs e)
        {
            DeviceLocation[] selected = SelectedNetworkDevices();
            // Properties works only with exactly one selected unit.
            if (selected.Length != 1)
                return;
            foreach (DevicePropertiesForm open in propertiesList)
            {
                // Open windows are matched by the device ID as text.
                if (open.ID == selected[0].DeviceId.ToString())
                {
                    open.BringToFront();
                    open.Activate();
                    return;
                }
            }
            DeviceConfiguration config = nwkInstance.getDeviceConfiguration((byte)selected[0].DeviceId);
            if (config == null)
                return;
            DevicePropertiesForm form = new DevicePropertiesForm(selected[0], config);
            propertiesList.Add(form);
            form.Show();
        }

        private void btnProgramMode_Click(object sender, EventArgs e)
        {
            SwitchSelected(true);
        }

        private void btnRunMode_Click(object sender, EventArgs e)
        {
            SwitchSelected(false);
        }

        void SwitchSelected(bool programMode)
        {
            foreach (ListViewItem item in listViewNetworkDevices.SelectedItems)
            {
                int i = (int)item.Tag;
                if (programMode)
                    nwkInstance.SwitchToProgramMode((byte)nwklistViewDevices[i].DeviceId);
                else
                    nwkInstance.SwitchToRunMode((byte)nwklistViewDevices[i].DeviceId);
                // The stored flag and the item's look follow the requested mode for each selected
                // unit, set right after the command is sent.
                nwklistViewDevices[i].programMode = programMode;
                UpdateNetworkItem(item);
            }
        }

        #endregion
    }
}
