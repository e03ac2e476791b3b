/*
 * Holds one device's ID, firmware version, checksum and flags, and builds a display label from
 * them.
 */
namespace Deploy3G
{
    public struct DeviceLocation
    {
        public int DeviceId;
        public string firmwareVersion;
        public bool isOnActiveProject;
        public byte deviceLoc;
        public string checkSum;
        public bool programMode;
        public string DisplayText
        {
            get
            {
                // For ID 7, checksum "AB12" and firmware "1.2" this gives "7 : AB12\nv1.2"; with
                // no firmware the second line is left off.
                return DeviceId.ToString() + " : "
                    + checkSum 
                    + ((string.IsNullOrEmpty(firmwareVersion)) ? "" : "\nv" + firmwareVersion);
            }
        }
    }
}
