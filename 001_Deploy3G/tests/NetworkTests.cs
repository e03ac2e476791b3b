using System;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using LadderUnitStub;
using Xunit;

namespace Deploy3G.Tests
{
    public class NetworkTests : IDisposable
    {
        LadderUnit unit5 = new LadderUnit(5, 629, 0x5A);
        LadderUnit unit7 = new LadderUnit(7, 605);
        Form1 main = new Form1("127.0.0.1");
        /// <summary>
        /// Kept so Dispose can restore the culture that the constructor changes for the whole
        /// thread.
        /// </summary>
        CultureInfo culture = CultureInfo.CurrentCulture;

        // Firmware versions are read as a user whose locale writes decimals with a comma sees them.
        public NetworkTests()
        {
            CultureInfo.CurrentCulture = new CultureInfo("de-DE");
            main.Show();
            // The scan runs before each test, so every test can rely on both units already being
            // in nwklistViewDevices.
            main.ScanNetwork();
        }

        public void Dispose()
        {
            main.Dispose();
            unit5.Dispose();
            unit7.Dispose();
            CultureInfo.CurrentCulture = culture;
        }

        /// <summary>
        /// Builds one line of ladder file text for an element of the given type and grid position;
        /// all its other fields are fixed.
        /// </summary>
        static string Contact(int type, int position, string address = "")
        {
            return "\"NewContact\",1,\"\"," + type + ",1," + position + ",1,1,\"" + address + "\",0,0,0,\"\",\"\",\"\",\"\",0,#FALSE#,1,1,\"\",\"\"\r\n";
        }

        // One rung, IN:1 driving OUT:1: 15 bytes whose checksum is 57.
        static readonly string Ladder = "\"NetX Ladder File V2.0\"\r\n\"header\"\r\n7,1,1,\"\"\r\n" +
            Contact(0, 1, "IN:1") + Contact(4, 2) + Contact(4, 3) + Contact(4, 4) + Contact(4, 5) + Contact(2, 6, "OUT:1");

        /// <summary>
        /// Selects exactly the rows whose device IDs are given and deselects the rest; each row's
        /// Tag is its index in nwklistViewDevices.
        /// </summary>
        void Select(params int[] ids)
        {
            foreach (ListViewItem item in ((ListView)Ui.Find(main, "listViewNetworkDevices")).Items)
                item.Selected = ids.Contains(main.nwklistViewDevices[(int)item.Tag].DeviceId);
        }

        [Fact]
        public void AScanFindsTheUnitsWithTheirCheckSumAndFirmware()
        {
            Assert.Equal(2, Form1.nwklistViewLastAddedDeviceCounter);
            DeviceLocation[] found = main.nwklistViewDevices.Take(2).OrderBy(d => d.DeviceId).ToArray();
            Assert.Equal(new[] { 5, 7 }, found.Select(d => d.DeviceId));
            // A unit holding no program reports checksum 65535: the stub's sum over an empty
            // program is 0, and (0 - 1) & 0xFFFF gives 65535.
            Assert.Equal(new[] { "65535", "65535" }, found.Select(d => d.checkSum));
            // Under de-DE the versions must still read with a dot. Firmware 629 arrives as minor
            // 29 and major 6, and 605 must keep its leading zero as 6.05.
            Assert.Equal(new[] { "6.29", "6.05" }, found.Select(d => d.firmwareVersion));
            // Min of the row texts picks unit 5's row, since "5" sorts before "7". The text joins
            // ID and checksum, then the version on a second line.
            Assert.Equal("5 : 65535\nv6.29", ((ListView)Ui.Find(main, "listViewNetworkDevices")).Items.Cast<ListViewItem>().Select(i => i.Text).Min());
        }

        [Fact]
        public void ADownloadLeavesTheCompiledProgramAndSyncFindsItMatching()
        {
            // Device 5 gets this program because its LadderProgramFileName equals the library
            // entry's ProgramName.
            Form1.activeProject.LadderLibrary = new[] { new LadderProgram { ProgramName = "lamp.ldr", Code = Ladder } };
            Form1.activeProject.DeviceList = new[] { new Device { Configuration = new DeviceConfiguration { DeviceID = "5" }, LadderProgramFileName = "lamp.ldr" } };
            Select(5);

            // After a plain download, whose closing message is answered OK, the unit holds the 15
            // bytes and is back in run mode. The list shows the new checksum 57 in place of 65535.
            Ui.WithDialogs(() => main.DownloadToSelected(false), box => Ui.Answer(box, "OK"));
            Assert.Equal(15, unit5.Program.Count);
            Assert.Equal(57, unit5.CheckSum);
            Assert.False(unit5.ProgramMode);
            Assert.Equal("57", main.nwklistViewDevices.First(d => d.DeviceId == 5).checkSum);

            // A unit whose program matches is left as it is: here, in program mode.
            Form1.nwkInstance.SwitchToProgramMode(5);
            Ui.WithDialogs(() => main.DownloadToSelected(true), box => Ui.Answer(box, "OK"));
            Assert.True(unit5.ProgramMode);

            // One extra zero byte makes the unit report 16 bytes and checksum 58, so sync now
            // downloads again, leaving 15 bytes and run mode.
            unit5.Program.Add(0);
            Ui.WithDialogs(() => main.DownloadToSelected(true), box => Ui.Answer(box, "OK"));
            Assert.Equal(15, unit5.Program.Count);
            Assert.False(unit5.ProgramMode);
        }

        [Fact]
        public void SettingsAreReadDownloadedAndReadBack()
        {
            // These values are the stub's defaults: the UpStream, DownStream and HostID bytes that
            // the form names -One, +One and None, CB14 on, and the 127.0.0 network, which the unit
            // sends in reverse octet order.
            DeviceConfiguration config = Form1.nwkInstance.getDeviceConfiguration(5);
            Assert.Equal("-One", config.UpStream);
            Assert.Equal("+One", config.DownStream);
            Assert.Equal("None", config.HostID);
            Assert.Equal("true", config.CB14);
            Assert.Equal("127.0.0", config.NetworkIP);
            Assert.Equal("255.255.255.0", config.NetworkMask);
            Assert.Equal("127.0.0.1", config.NetworkGateWay);

            config.UpStream = "12";
            config.DivertLBranch = "3";
            config.CW15 = "200";
            config.CB14 = "false";
            config.NetworkMask = "255.255.0.0";
            config.NetworkGateWay = "127.0.0.9";
            // Reading back afterwards shows every changed setting, NetworkIO still as first read,
            // and the unit left in run mode.
            Assert.True(Form1.nwkInstance.DownloadConfiguration(config, 5));

            DeviceConfiguration read = Form1.nwkInstance.getDeviceConfiguration(5);
            Assert.Equal("12", read.UpStream);
            Assert.Equal("3", read.DivertLBranch);
            Assert.Equal("200", read.CW15);
            Assert.Equal("false", read.CB14);
            Assert.Equal("true", read.NetworkIO);
            Assert.Equal("255.255.0.0", read.NetworkMask);
            Assert.Equal("127.0.0.9", read.NetworkGateWay);
            Assert.False(unit5.ProgramMode);

            // Below firmware 6.28 a unit has no mask or gateway, and none is asked for or sent.
            DeviceConfiguration old = null;
            // Unit 7 does not answer mask or gateway requests. Any message box is answered OK, and
            // NetworkMask stays null.
            Ui.WithDialogs(() => old = Form1.nwkInstance.getDeviceConfiguration(7), box => Ui.Answer(box, "OK"));
            Assert.Null(old.NetworkMask);
            old.HostID = "4";
            // The download still returns true without mask and gateway, and HostID 4 is read back.
            Assert.True(Form1.nwkInstance.DownloadConfiguration(old, 7));
            Assert.Equal("4", Form1.nwkInstance.getDeviceConfiguration(7).HostID);
        }

        [Fact]
        public void ABulkUpdateSetsTheHundredsOfEachUnitAndKeepsItsOwnOctetsWhereABoxIsBlank()
        {
            // A third unit at the default firmware 629 but with its own mask and gateway, to show
            // which octets a bulk update keeps.
            using (LadderUnit unit9 = new LadderUnit(9))
            {
                unit9.NetworkMask = new byte[] { 255, 255, 0, 0 };
                unit9.NetworkGateWay = new byte[] { 10, 1, 1, 1 };
                // Scanned again so that unit 9 appears in the list before it is selected.
                main.ScanNetwork();
                Select(5, 7, 9);
                // The configure dialog edits all three units at once: "1xx" sets only the hundreds
                // of each ID, and the filled mask and gateway boxes set just the last octet. Other
                // windows are answered OK.
                Ui.WithDialogs(() => Ui.Click(main, "btnConfigure"), dialog =>
                {
                    if (!(dialog is DeviceClass)) { Ui.Answer(dialog, "OK"); return; }
                    Ui.Find(dialog, "txtBoxDeviceIP0").Text = "1xx";
                    Ui.Find(dialog, "txtSubnetMask0").Text = "128";
                    Ui.Find(dialog, "txtGateWay0").Text = "254";
                    Ui.Click(dialog, "btnSave");
                });
                // The stub keeps the ID's last two digits and takes the hundreds sent: 5 becomes 1
                // * 100 + 5 = 105.
                Assert.Equal(105, unit5.DeviceID);
                Assert.Equal(107, unit7.DeviceID);
                Assert.Equal(109, unit9.DeviceID);
                Assert.Equal("255.255.255.128", string.Join(".", unit5.NetworkMask));
                // Unit 9 keeps its own 255.255.0 and 10.1.1 octets; only the last octets become
                // 128 and 254.
                Assert.Equal("255.255.0.128", string.Join(".", unit9.NetworkMask));
                Assert.Equal("127.0.0.254", string.Join(".", unit5.NetworkGateWay));
                Assert.Equal("10.1.1.254", string.Join(".", unit9.NetworkGateWay));
            }
        }

        [Fact]
        public void AForcedOutputShowsInTheStatusAndResetClearsIt()
        {
            Select(5);
            // Clicked twice, yet only one properties form is listed for the device.
            Ui.Click(main, "btnProperties");
            Ui.Click(main, "btnProperties");
            DevicePropertiesForm properties = Form1.propertiesList.Single();
            ((CheckBox)Ui.Find(properties, "forceOutputOn2")).Checked = true;
            ((CheckBox)Ui.Find(properties, "forceOutputOff1")).Checked = true;
            // Pumping messages for 800 ms lets the form send the force request and poll the
            // status, which the stub reports as ForcedMask & ForcedLevels.
            Ui.Pump(800);
            // Mask 3 forces outputs 1 and 2, and levels 2 drives only output 2 on, so 3 & 2 = 2
            // lights output 2 and leaves output 1 gray. Input 2 is lit because 0x5A has its bit of
            // value 2 set.
            Assert.Equal(3, unit5.ForcedMask);
            Assert.Equal(2, unit5.ForcedLevels);
            Assert.Equal(System.Drawing.Color.Lime, Ui.Find(properties, "outputLEDImg2").BackColor);
            Assert.Equal(System.Drawing.Color.LightGray, Ui.Find(properties, "outputLEDImg1").BackColor);
            Assert.Equal(System.Drawing.Color.Lime, Ui.Find(properties, "inputLEDImg2").BackColor);

            Form1.nwkInstance.SwitchToProgramMode(5);
            // The unit is put in program mode first, so the test shows that reset, confirmed with
            // Yes, clears the forces and returns the unit to run mode.
            Ui.WithDialogs(() => Ui.Click(properties, "resetButton"), box => Ui.Answer(box, "Yes"));
            Assert.Equal(0, unit5.ForcedMask);
            Assert.False(unit5.ProgramMode);

            properties.Close();
            // Closing a properties form removes it from the static propertiesList.
            Assert.Empty(Form1.propertiesList);

            // Below firmware 6.29 the force controls are hidden.
            Select(7);
            // Opening properties for the 6.05 unit brings up a message box, answered OK.
            Ui.WithDialogs(() => Ui.Click(main, "btnProperties"), box => Ui.Answer(box, "OK"));
            properties = Form1.propertiesList.Single();
            Assert.False(Ui.Find(properties, "forceOutputOn1").Visible);
            properties.Close();
        }
    }
}
