/*
 * Drives project editing on Form1 through its buttons and dialogs and checks the static
 * activeProject, isProjectModified and activeProjectPath that it updates. The tests add single
 * devices and ranges, import and assign a ladder program, list programs for export, and save and
 * reopen a project. Each test builds a new form and adds its own devices.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace Deploy3G.Tests
{
    public class ProjectTests
    {
        Form1 main = new Form1("127.0.0.1");

        public ProjectTests()
        {
            main.Show();
        }

        // Adds devices through DeviceClass as Form1's Add Device opens it, answering any message
        // box with OK.
        void AddDevices(string first, string last = null)
        {
            Ui.WithDialogs(() => Ui.Click(main, "btnAddDevice"), dialog =>
            {
                if (!(dialog is DeviceClass)) { Ui.Answer(dialog, "OK"); return; }
                if (last != null)
                {
                    ((CheckBox)Ui.Find(dialog, "addMultiCheckBox")).Checked = true;
                    Ui.Find(dialog, "txtBoxDeviceIPRange").Text = last;
                }
                Ui.Find(dialog, "txtBoxDeviceIP0").Text = first;
                Ui.Click(dialog, "btnSave");
                // Close ends the modal dialog, so the Add Device click returns.
                dialog.Close();
            });
        }

        [Fact]
        public void AddingOneDeviceAndARange()
        {
            AddDevices("10");
            Assert.True(Form1.isProjectModified);
            Device device = Form1.activeProject.DeviceList.Single();
            Assert.Equal("10", device.Configuration.DeviceID);
            // NetworkIP comes from the host address the form started on, and UpStream defaults to
            // -One.
            Assert.Equal("127.0.0", device.Configuration.NetworkIP);
            Assert.Equal("-One", device.Configuration.UpStream);

            // A range from 20 to 22 adds both ends and every ID between them, after the device
            // already there.
            AddDevices("20", "22");
            Assert.Equal(new[] { "10", "20", "21", "22" }, Form1.activeProject.DeviceList.Select(d => d.Configuration.DeviceID));
            Assert.Equal(4, ((ListView)Ui.Find(main, "listViewProjectDevices")).Items.Count);

            // A range whose end is not above its start, or is not a number from 0 to 254, adds
            // nothing.
            AddDevices("30", "30");
            AddDevices("30", "x4");
            AddDevices("30", "-5");
            // Not even device 30 itself is added by the rejected ranges.
            Assert.Equal(4, Form1.activeProject.DeviceList.Length);
        }

        [Fact]
        public void ImportAssignAndExportAProgram()
        {
            AddDevices("10");
            string file = Path.Combine(Path.GetTempPath(), "conveyor.ldr");
            File.WriteAllText(file, "old");
            main.ImportLadderProgram(file);
            File.WriteAllText(file, "new");
            // Importing a file whose name is already in the library replaces its code rather than
            // adding a second entry.
            main.ImportLadderProgram(file);
            LadderProgram program = Form1.activeProject.LadderLibrary.Single();
            Assert.Equal("conveyor.ldr", program.ProgramName);
            Assert.Equal("new", program.Code);

            ((ListView)Ui.Find(main, "listViewProjectDevices")).Items[0].Selected = true;
            ((ListBox)Ui.Find(main, "lstLadderPrograms")).SelectedIndex = 0;
            // Assign writes the selected program's name into the selected device's
            // LadderProgramFileName.
            Ui.Click(main, "btnAssign");
            Assert.Equal("conveyor.ldr", Form1.activeProject.DeviceList[0].LadderProgramFileName);

            string[] listed = null;
            // The export dialog lists the library's programs; the handler reads them and closes
            // the dialog without exporting.
            Ui.WithDialogs(() => Ui.Click(main, "btnExport"), dialog =>
            {
                listed = ((CheckedListBox)Ui.Find(dialog, "ListLadderPrograms")).Items.Cast<string>().ToArray();
                dialog.Close();
            });
            Assert.Equal(new[] { "conveyor.ldr" }, listed);
        }

        [Fact]
        public void ASavedProjectOpensWithItsDevicesAndPrograms()
        {
            AddDevices("10");
            string ladder = Path.Combine(Path.GetTempPath(), "mixer.ldr");
            File.WriteAllText(ladder, "\"NetX Ladder File V2.0\"");
            main.ImportLadderProgram(ladder);
            Form1.activeProject.DeviceList[0].LadderProgramFileName = "mixer.ldr";

            string path = Path.GetTempFileName();
            // Saving clears the modified flag, and NewProject leaves no device list.
            main.SaveProject(path);
            Assert.False(Form1.isProjectModified);
            main.NewProject();
            Assert.Null(Form1.activeProject.DeviceList);

            // Opening restores the devices, their assignments and the program text, and records
            // the path.
            main.OpenProject(path);
            Assert.Equal("10", Form1.activeProject.DeviceList.Single().Configuration.DeviceID);
            Assert.Equal("mixer.ldr", Form1.activeProject.DeviceList[0].LadderProgramFileName);
            Assert.Equal("\"NetX Ladder File V2.0\"", Form1.activeProject.LadderLibrary.Single().Code);
            Assert.Equal(path, Form1.activeProjectPath);
        }
    }
}
