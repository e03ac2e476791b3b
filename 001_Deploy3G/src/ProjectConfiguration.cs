namespace Deploy3G
{
    /// <summary>
    /// A project file: its devices and its library of ladder programs, written and read by
    /// XmlSerializer.
    /// </summary>
    public class ProjectConfiguration
    {
        public Device[] DeviceList;
        public LadderProgram[] LadderLibrary;
    }

    public class Device
    {
        public DeviceConfiguration Configuration;
        /// <summary>
        /// The ProgramName of the LadderLibrary entry assigned to this device, or empty.
        /// </summary>
        public string LadderProgramFileName;
    }

    /// <summary>
    /// NetworkIP holds the first three octets; the fourth is DeviceID.
    /// </summary>
    public class DeviceConfiguration
    {
        public string DeviceID;
        public string NetworkIP;
        public string NetworkMask;
        public string NetworkGateWay;
        public string UpStream;
        public string DownStream;
        public string MergeBranch;
        public string DivertLBranch;
        public string DivertRBranch;
        public string HostID;
        public string NetworkIO;
        public string CB14;
        public string CW15;
    }

    public class LadderProgram
    {
        public string ProgramName;
        /// <summary>
        /// The text of the ladder file.
        /// </summary>
        public string Code;
    }
}
