/*
 * Exchanges UDP command packets with networked controllers. Each request fills an eight-byte
 * LdrData array, gets a fixed header stamped on it, and goes to the host's first three address
 * bytes plus a one-byte device id. Replies are found by polling a socket and matching the header
 * and a command byte that has the 0x80 bit set. initalizeNetworkConfiguration must run first,
 * because it sets the static hostIP and creates the shared socket that most queries use. Discovery
 * fills the shared device table and asks each new device for its firmware version, which later
 * decides how much configuration is read or written.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Net.NetworkInformation;
using System.Windows.Forms;
using System.Timers;
using System.Runtime.InteropServices;
using System.Globalization;
using LadderClass.Net;


namespace Deploy3G
{
    public class NetworkInterface
    {


        #region Constants

        /// <summary>
        /// Values named DNT_ go in LdrData[1] as the command byte, and values named LDR_ go in
        /// LdrData[2] as a sub-command when sending. A reply repeats the command byte with
        /// RESPONCE_MSK ORed in, so DNT_DNLOAD_CMDS 0x3F comes back as 0xBF and DNT_GET_CFG1 0x37
        /// comes back as 0xB7.
        /// </summary>
        private const int DNT_SYS_CMDS = 0x3C;
        private const int LDR_RUN_MODE = 0x07;
        private const int LDR_PROGRAM_MODE = 0x08;
        private const int DNT_DNLOAD_CMDS = 0x3F;
        private const int LDR_DNLOAD_START = 0x01;
        private const int LDR_DNLOAD_STATUS = 0x03;
        private const int LDR_DNLOAD_TIMESTAMP = 0x02;
        private const int RESPONCE_MSK = 0x80;
        private const int DNT_DNLOAD_SECTOR = 0x3E;
        private const int DNT_GET_CFG1 = 0x37;
        private const int DNT_GET_CFG2 = 0x38;
        private const int DNT_GET_NET_MASK = 0x46;
        private const int DNT_GET_NET_GATE = 0x48;
        private const int DNT_FpVersion = 0x36;

        #endregion
        #region Variables

        /// <summary>
        /// Shared socket bound to hostIP on a port the OS picks. Discovery, configuration reads,
        /// status queries and the mode switches send and receive on it. Ladder download and
        /// configuration writes bind their own socket for part of their exchange, so replies to
        /// those requests queue there instead of here.
        /// </summary>
        Socket mMsgSock;
        /// <summary>
        /// Raw LdrData of the latest CFG1 and CFG2 replies, copied in getDeviceConfiguration.
        /// DownloadIPConfiguration uses Cfg2Bytes[3..7] and bits 2-3 of Cfg1Bytes[7] as defaults
        /// for fields left empty, and it reads the target device's configuration just before it
        /// builds its packet.
        /// </summary>
        byte[] Cfg1Bytes = new byte[8];
        byte[] Cfg2Bytes = new byte[8];
        /// <summary>
        /// Static, so every instance shares one host address. Its first three bytes form the
        /// network part of every device address that SendMessage2Device builds.
        /// </summary>
        public static IPAddress hostIP;

        #endregion

        #region IP Conversion Methods

        /// <summary>
        /// Throws NullReferenceException until initalizeNetworkConfiguration has set hostIP.
        /// </summary>
        public String gethostIP()
        {
            return hostIP.ToString();
        }
        #endregion

        #region Methods
        /// <summary>
        /// Serialises a header-plus-data packet through a temporary unmanaged buffer. The result is
        /// Marshal.SizeOf(obj) bytes long, so the whole marshalled packet is produced whatever
        /// value the Len field holds.
        /// </summary>
        byte[] StructureToByteArray(object obj)
        {
            //Allocates the byte buffer;  
            int len = Marshal.SizeOf(obj);            
            byte[] arr = new byte[len];            
            //Allocates the block for the object  
            IntPtr ptr = Marshal.AllocHGlobal(len);  
            //Copies the object into the memory list  
            Marshal.StructureToPtr(obj, ptr, true);
            //Copies the object into the byte array  
            Marshal.Copy(ptr, arr, 0, len);
            //Frees the block allocated for the object  
            Marshal.FreeHGlobal(ptr);

            return arr; 
        }
        
        /// <summary>
        /// Query the device for check sum
        /// </summary>
        public void queryCheckSum(byte IPdigit4)
        {
            // Asks the device for its download status without waiting for the answer. The reply,
            // which carries the checksum in LdrData[5..6], is picked up later by recveCheckSum or
            // checkForNewDevice draining the shared socket.
            LDRMsgENet queryChecksumMsg = new LDRMsgENet();
            
            queryChecksumMsg.LdrData = new byte[8];
            // The device id travels twice: in the last address byte of the destination, and here
            // in the first data byte.
            queryChecksumMsg.LdrData[0] = IPdigit4;
            queryChecksumMsg.LdrData[1] = DNT_DNLOAD_CMDS;
            queryChecksumMsg.LdrData[2] = LDR_DNLOAD_STATUS;

            SendMessage2Device(mMsgSock, IPdigit4, queryChecksumMsg);

            // The short pause spaces this send from the next one when callers query several
            // devices in a row.
            System.Threading.Thread.Sleep(1);
       }

        /// <summary>
        /// Sends a firmware version query. The 0xB6 reply is not read here; checkForNewDevice
        /// stores it in the matching table entry when it drains the socket.
        /// </summary>
        public void QueryFirmware(byte deviceID)
        {
            LDRMsgENet cmd = new LDRMsgENet();

            cmd.LdrData = new byte[8];
            cmd.LdrData[0] = deviceID;
            cmd.LdrData[1] = DNT_FpVersion;


            SendMessage2Device(this.mMsgSock, deviceID, cmd);
            System.Threading.Thread.Sleep(1);

        }

        /// <summary>
        /// This is used to receive the response packet from the device and fill in the packet structure
        /// </summary>
        void ByteArrayToStructure(byte[] bytearray, ref LDRMsgENet obj)
        {
            // Copies the first Marshal.SizeOf bytes of the receive buffer into unmanaged memory
            // and reads a fresh LDRMsgENet back, replacing the caller's value through ref. The
            // 100-byte buffers used by callers must be at least that size, or Marshal.Copy throws.
            int len = Marshal.SizeOf(obj);
            IntPtr i = Marshal.AllocHGlobal(len);
            Marshal.Copy(bytearray, 0, i, len);
            obj = (LDRMsgENet)Marshal.PtrToStructure(i, obj.GetType());
            Marshal.FreeHGlobal(i);
        }
        /// <summary>
        /// create the messaging sockets
        /// </summary>
        void createSocket()
        {
            //Bind Message Socket
            IPEndPoint localMsgEp = new IPEndPoint(hostIP, 0);

            // Create the ethernet messaging socket
            mMsgSock = new Socket(localMsgEp.Address.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
            // Binding to port 0 lets the OS pick a free local port. Devices answer to the sender's
            // endpoint, so their replies arrive on this socket.
            mMsgSock.Bind(localMsgEp);
        }

        /// <summary>
        /// Returns every address the resolver gives for the local host name. These are the
        /// candidates for the string passed to initalizeNetworkConfiguration.
        /// </summary>
        public IPAddress[] getNetworkList()
        {
            IPHostEntry pc = Dns.GetHostEntry(Dns.GetHostName());
            return (pc.AddressList);
        }

        /// <summary>
        /// IPAddress.Parse throws FormatException for an invalid string, in which case no socket is
        /// created and hostIP is left as it was.
        /// </summary>
        public void initalizeNetworkConfiguration(string IP)
        {
            hostIP = IPAddress.Parse(IP);
            createSocket();
        }

        /// <summary>
        /// Default data length of 8, the full LdrData array every caller allocates.
        /// </summary>
        public void SendMessage2Device(Socket lmMsgSock, byte IPdigit4, LDRMsgENet pTxStruct)
        {
            SendMessage2Device(lmMsgSock, IPdigit4, pTxStruct, 8);
        }

        /// <summary>
        /// Builds the destination by replacing the last byte of the host address. A host at
        /// a.b.c.10 with IPdigit4 25 sends to a.b.c.25 on the fixed port below.
        /// </summary>
        public void SendMessage2Device(Socket lmMsgSock, byte IPdigit4, LDRMsgENet pTxStruct, ushort PktLen)
        {
            byte[]   bytIP = hostIP.GetAddressBytes();
            bytIP[3] = IPdigit4;
            IPAddress deviceAddr = new IPAddress(bytIP);
            IPEndPoint targetMsgEp = new IPEndPoint(deviceAddr, 44818);

            // A fresh packet gets the fixed signature and session values that every receive loop
            // checks for. LdrData is taken by reference from pTxStruct, so callers can keep
            // mutating one msg between sends, as the download sequence does.
            LDRMsgENet pMsg = new LDRMsgENet();

            pMsg.LdrMsgSign = 0xDABA;
            pMsg.SessionID = 0x9A8A7B6B;
            pMsg.Len = PktLen;
            pMsg.LdrData = pTxStruct.LdrData;

            // Len tells the device how many data bytes matter, but the full marshalled packet is
            // always transmitted.
            byte[] data = StructureToByteArray(pMsg);

            lmMsgSock.SendTo(data, data.Length, SocketFlags.None, targetMsgEp);
        }

        /// <summary>
        /// Drains only what is already queued and never waits. It returns an empty string if no
        /// matching status reply from queryDeviceID is found. Every other packet read here is
        /// discarded, including replies meant for other callers.
        /// </summary>
        public string recveCheckSum(byte queryDeviceID)
        {
            LDRMsgENet pLdrPacket = new LDRMsgENet();
            byte[] bytes = new byte[100];
            string rCheckSum = "";

            EndPoint targetMsgEp = new IPEndPoint(0, 0);

            while (mMsgSock.Available > 0)
            {
                try
                { //receive packets from any IP or network
                    mMsgSock.ReceiveFrom(bytes, SocketFlags.None, ref targetMsgEp);
                }
                catch (SocketException) { }

                ByteArrayToStructure(bytes, ref pLdrPacket);

                // Packets without the signature and session values that SendMessage2Device stamps,
                // or with Len below 2, are ignored.
                if ((pLdrPacket).LdrMsgSign == 0xDABA &&
                    (pLdrPacket).SessionID == 0x9A8A7B6B &&
                    (pLdrPacket).Len >= 2)
                {
                    IPEndPoint tempRemoteEP = (IPEndPoint)targetMsgEp;
                    byte[] address = tempRemoteEP.Address.GetAddressBytes();
                    // The replying device is identified by the last byte of the sender's address,
                    // not by LdrData[0].
                    int IPdigit4 = address[3];

                    if ((((pLdrPacket).LdrData[1] == (DNT_DNLOAD_CMDS | RESPONCE_MSK)) &&
                            (pLdrPacket).LdrData[2] == LDR_DNLOAD_STATUS) && IPdigit4 == queryDeviceID)
                    {

                        // The checksum is little-endian in bytes 5 and 6. For example, [5]=0x34
                        // and [6]=0x12 give 0x12*256+0x34 = 4660, returned as "4660".
                        return (pLdrPacket.LdrData[6] * 256 + pLdrPacket.LdrData[5]).ToString();

                    }
                }
            }return rCheckSum;
        }
        /// <summary>
        /// Processes every queued packet. A status reply from a device not yet in the table is
        /// appended at Form1.nwklistViewLastAddedDeviceCounter, which counts the filled slots, and
        /// a firmware query is then sent to that device. Firmware replies update the
        /// firmwareVersion of an existing entry. Returns true only if at least one device was added
        /// in this call.
        /// </summary>
        public Boolean checkForNewDevice(DeviceLocation[] nwklistViewDevices)
        {
            LDRMsgENet pLdrPacket = new LDRMsgENet();
            byte[] bytes = new byte[100];
            EndPoint targetMsgEp = new IPEndPoint(0, 0);
            Boolean alreadyExistDevice = false;
            int addedDeviceCount = 0;
            

            while (mMsgSock.Available > 0)
            {
                // Reset for each packet so that one known device does not block adding the next
                // one.
                alreadyExistDevice = false;
                try //receive packets from any IP or network
                {
                    mMsgSock.ReceiveFrom(bytes, SocketFlags.None, ref targetMsgEp);

                }
                catch (SocketException) { }


                ByteArrayToStructure(bytes, ref pLdrPacket);

                IPEndPoint tempRemoteEP = (IPEndPoint)targetMsgEp;
                byte[] address = tempRemoteEP.Address.GetAddressBytes();
                int IPdigit4 = address[3];

                if (pLdrPacket.LdrMsgSign == 0xDABA &&
                    pLdrPacket.SessionID == 0x9A8A7B6B &&
                    pLdrPacket.Len >= 2)
                {
                    if (pLdrPacket.LdrData[1] == (DNT_DNLOAD_CMDS | RESPONCE_MSK) &&
                    pLdrPacket.LdrData[2] == LDR_DNLOAD_STATUS)
                    {
                        // Duplicates are detected by DeviceId among the filled slots only. The
                        // bound on the array length stops a counter larger than the table from
                        // indexing past it.
                        for (int i = 0; i < Form1.nwklistViewLastAddedDeviceCounter && i < nwklistViewDevices.Length; i++)
                        {
                            if (nwklistViewDevices[i].DeviceId == IPdigit4)
                                alreadyExistDevice = true;
                        }


                        // Once the counter reaches the table length, further new devices are not
                        // added and no firmware query is sent for them.
                        if (!alreadyExistDevice &&
                            Form1.nwklistViewLastAddedDeviceCounter >= 0 &&
                            Form1.nwklistViewLastAddedDeviceCounter < nwklistViewDevices.Length)
                        {
                            nwklistViewDevices[Form1.nwklistViewLastAddedDeviceCounter].DeviceId = IPdigit4;
                            // The same little-endian checksum as in recveCheckSum: bytes [5] and
                            // [6], low byte first.
                            nwklistViewDevices[Form1.nwklistViewLastAddedDeviceCounter].checkSum = (pLdrPacket.LdrData[6] * 256 + pLdrPacket.LdrData[5]).ToString();
                            // Bit 0 of LdrData[7] marks a device that reports program mode.
                            if ((pLdrPacket.LdrData[7] & 0x01) != 0)
                                nwklistViewDevices[Form1.nwklistViewLastAddedDeviceCounter].programMode = true;
                            else
                                nwklistViewDevices[Form1.nwklistViewLastAddedDeviceCounter].programMode = false;

                            Form1.nwklistViewLastAddedDeviceCounter++;

                           // The firmware reply may be drained later in this same loop if it
                           // arrives quickly enough; otherwise a later call records it.
                           this.QueryFirmware((byte)IPdigit4);
                            addedDeviceCount++;
                        }

                    }

                    else if (pLdrPacket.LdrData[1] == (DNT_FpVersion | RESPONCE_MSK))
                    {

                        for (int i = 0; i < Form1.nwklistViewLastAddedDeviceCounter && i < nwklistViewDevices.Length; i++)
                        {
                            if (nwklistViewDevices[i].DeviceId == IPdigit4)
                                nwklistViewDevices[i].firmwareVersion = pLdrPacket.LdrData[3].ToString() + '.' + pLdrPacket.LdrData[2].ToString("00");
                        }

                    }
                }

                // A fresh zeroed buffer keeps a short datagram from carrying bytes left over from
                // the previous packet.
                bytes = new byte[100];
            }

            return (addedDeviceCount > 0);
        }

        /// <summary>
        /// Fires the four configuration queries back to back without reading replies.
        /// getDeviceConfiguration collects the answers and re-sends only the parts still missing.
        /// </summary>
        public void queryDeviceConfiguration(byte IPdigit4)
        {

            LDRMsgENet queryConfigMsg = new LDRMsgENet();
            //send the packet, and wait for the response from the device

            queryConfigMsg.LdrData = new byte[8];

            // Every send needs its own new message because each query overwrites LdrData[1].
            queryConfigMsg.LdrData[0] = IPdigit4;
            queryConfigMsg.LdrData[1] = DNT_GET_CFG1;
            SendMessage2Device(mMsgSock, IPdigit4, queryConfigMsg);

            System.Threading.Thread.Sleep(1);

            queryConfigMsg = new LDRMsgENet();
            queryConfigMsg.LdrData = new byte[8];

            queryConfigMsg.LdrData[0] = IPdigit4;
            queryConfigMsg.LdrData[1] = DNT_GET_CFG2;
            SendMessage2Device(mMsgSock, IPdigit4, queryConfigMsg);

            System.Threading.Thread.Sleep(1);

            queryConfigMsg = new LDRMsgENet();
            queryConfigMsg.LdrData = new byte[8];

            queryConfigMsg.LdrData[0] = IPdigit4;
            queryConfigMsg.LdrData[1] = DNT_GET_NET_MASK;
            SendMessage2Device(mMsgSock, IPdigit4, queryConfigMsg);

            System.Threading.Thread.Sleep(1);

            queryConfigMsg = new LDRMsgENet();
            queryConfigMsg.LdrData = new byte[8];

            queryConfigMsg.LdrData[0] = IPdigit4;
            queryConfigMsg.LdrData[1] = DNT_GET_NET_GATE;
            SendMessage2Device(mMsgSock, IPdigit4, queryConfigMsg);

            System.Threading.Thread.Sleep(1);
        }

        /// <summary>
        /// The mMsgSock parameter hides the field, so the status query and its reply use the socket
        /// the caller passes, which is the download's private socket. Returns whether the device's
        /// stored program matches the given size and checksum, or false if no reply arrives in
        /// time.
        /// </summary>
        public Boolean DeviceProgramMatch(Socket mMsgSock, byte deviceID, int LadderSize, int LadderCheckSum)
        {
            LDRMsgENet queryChecksumMsg = new LDRMsgENet();
            //send the packet, and wait for the response from the device

            queryChecksumMsg.LdrData = new byte[8];
            queryChecksumMsg.LdrData[0] = deviceID;
            queryChecksumMsg.LdrData[1] = DNT_DNLOAD_CMDS;
            queryChecksumMsg.LdrData[2] = LDR_DNLOAD_STATUS;

            // Only three data bytes are meaningful here: the id, the command and the status
            // sub-command.
            SendMessage2Device(mMsgSock, deviceID, queryChecksumMsg, 3);
            int count = 250;

            //check the response from the device
            byte[] ldrbytes = new byte[100];
            EndPoint targetMsgEp = new IPEndPoint(0, 0);
            LDRMsgENet pLdrPacket = new LDRMsgENet();

            // The pre-decrement from 250 gives 249 passes. Each pass sleeps at least 1 ms, so the
            // wait is a little over a quarter of a second at best.
            while ((--count) != 0)
            {
                if (mMsgSock.Available > 0)
                {

                    try //receive packets from any IP or network
                    {
                        mMsgSock.ReceiveFrom(ldrbytes, SocketFlags.None, ref targetMsgEp);
                    }
                    catch (SocketException){}

                    ByteArrayToStructure(ldrbytes, ref pLdrPacket);

                    // The first reply carrying 0xBF ends the wait, whichever device sent it and
                    // whatever its header.
                    if (pLdrPacket.LdrData[1] == (DNT_DNLOAD_CMDS | RESPONCE_MSK))
                    {
                        // Size and checksum are little-endian pairs: size is [4]<<8|[3] and
                        // checksum is [6]<<8|[5]. For example, [3]=0xE8 and [4]=0x03 give 1000.
                        int size = (pLdrPacket).LdrData[4] << 8;
                        size |= (pLdrPacket).LdrData[3];

                        int checksum = (pLdrPacket).LdrData[6] << 8;
                        checksum |= (pLdrPacket).LdrData[5];

                        // If byte 7 equals the status sub-command, both size and checksum must
                        // match; any other value compares only the checksum.
                        if ((pLdrPacket).LdrData[7] == LDR_DNLOAD_STATUS)
                            return (LadderSize == size) && (LadderCheckSum == checksum);
                        else
                            return (LadderCheckSum == checksum);
                    }
                }

                System.Threading.Thread.Sleep(1);
            }

            return false;
        }

        /// <summary>
        /// Compiles the ladder program assigned to the device in the active project and streams it
        /// in six-byte sectors. It then verifies the result, sends a timestamp and returns the
        /// device to run mode. Every failure after program mode was entered, except the save
        /// timeout, sends a run-mode command before showing a message and returning false.
        /// </summary>
        public Boolean dowloadLadderProgram(byte deviceID, Boolean SyncMode)
        {
            byte[] ldrbytes = new byte[100];
            EndPoint targetMsgEp = new IPEndPoint(0, 0);
            LDRMsgENet pLdrPacket = new LDRMsgENet();

            string LadderFile = "";
            String LadderCode = "";

            // A private socket bound to the host address keeps the download's replies apart from
            // the shared socket's queue. The using declaration closes it on every return path.
            IPEndPoint localMsgEp = new IPEndPoint(hostIP, 0);
            using Socket lmMsgSock = new Socket(localMsgEp.Address.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
            lmMsgSock.Bind(localMsgEp);


            // Without an active project or device list there is nothing to download, and no
            // message is shown.
            if ((Form1.activeProject == null) || (Form1.activeProject.DeviceList == null))
                return false;

            // The first device whose configured DeviceID converts to this id supplies the program
            // name. Convert.ToInt16 throws if a DeviceID string is not numeric.
            for (int i = 0; i < Form1.activeProject.DeviceList.Length; i++)
                if (Convert.ToInt16(Form1.activeProject.DeviceList[i].Configuration.DeviceID) == deviceID)
                {
                    LadderFile = Form1.activeProject.DeviceList[i].LadderProgramFileName;
                    break;
                }

            // An empty name means no device entry matched, or the entry has no program assigned.
            if (LadderFile == "")
            {
                MessageBox.Show("Ladder Program not assigned to device " + deviceID);
                return false;
            }


            // If no library entry has this name, LadderCode stays empty and an empty file is
            // written.
            for (int i = 0; (Form1.activeProject.LadderLibrary != null) && (i < Form1.activeProject.LadderLibrary.Length); i++)
                if (Form1.activeProject.LadderLibrary[i].ProgramName.Equals(LadderFile))
                {
                    LadderCode = Form1.activeProject.LadderLibrary[i].Code;
                    break;
                }

            // The temp file is named only by the device id, so each download to the same id
            // overwrites the last one.
            string tempLadderFile = System.IO.Path.GetTempPath() + deviceID.ToString();
            using System.IO.TextWriter tw = new System.IO.StreamWriter(tempLadderFile);
            tw.Write(LadderCode);
            tw.Close();

            // clsLadderProgram reads from the file path, which is why the code text was written to
            // disk first. LadderSize, LadderCheckSum and LadderBinaryCode are used after a
            // successful compile.
            clsLadderProgram ladderProgram = new clsLadderProgram();
            ladderProgram.LadderFile = tempLadderFile;

            if (!ladderProgram.ReadProgram())
            {
                MessageBox.Show("Unable to read Ladder Program: " + LadderFile);
                return false;
            }

            if (!ladderProgram.CompileLadder())
            {
                MessageBox.Show("Ladder Program Compile or Syntax Error: " + LadderFile);
                return false;
            }


            LDRMsgENet msg = new LDRMsgENet();
            // In sync mode a device that already holds a program with the same size and checksum
            // is left untouched, and the call counts as success.
            if (SyncMode && DeviceProgramMatch(lmMsgSock, deviceID, ladderProgram.LadderSize, ladderProgram.LadderCheckSum))
                return true;

            msg.LdrData = new byte[8];


            // The device must be in program mode before the download start command. The 10 ms
            // pause gives it time to switch.
            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_SYS_CMDS;
            msg.LdrData[2] = LDR_PROGRAM_MODE;

            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, deviceID, msg);
            System.Threading.Thread.Sleep(10);

            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_DNLOAD_CMDS;
            msg.LdrData[2] = LDR_DNLOAD_START;

            // Size and checksum are sent little-endian. A size of 1000 (0x03E8) goes out as
            // [3]=0xE8 and [4]=0x03.
            msg.LdrData[3] = (byte)(ladderProgram.LadderSize & 0xFF);
            msg.LdrData[4] = (byte)((ladderProgram.LadderSize >> 8) & 0xFF);

            msg.LdrData[5] = (byte)(ladderProgram.LadderCheckSum & 0xFF);
            msg.LdrData[6] = (byte)((ladderProgram.LadderCheckSum >> 8) & 0xFF);


            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, deviceID, msg);
            System.Threading.Thread.Sleep(10);

            // LdrData is reused, so this status query still carries the size and checksum in bytes
            // 3 to 6 from the start message.
            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_DNLOAD_CMDS;
            msg.LdrData[2] = LDR_DNLOAD_STATUS;

            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, deviceID, msg);

            // Up to 100 passes of at least 2 ms each wait for the status reply that confirms the
            // device accepted the start.
            int count = 100;
            //check the response from the device
            while (count != 0)
            {
                count = count - 1;
                if (lmMsgSock.Available > 0)
                {

                    try
                    {
                        lmMsgSock.ReceiveFrom(ldrbytes, SocketFlags.None, ref targetMsgEp);
                    }
                    catch (SocketException){}

                    ByteArrayToStructure(ldrbytes, ref pLdrPacket);

                    if (pLdrPacket.LdrData[1] == (DNT_DNLOAD_CMDS | RESPONCE_MSK))
                    {
                        // Byte 7 equal to the status sub-command means the device is ready for
                        // sectors. Any other value aborts the download.
                        if (pLdrPacket.LdrData[7] == LDR_DNLOAD_STATUS)
                        {
                            break;
                        }
                        else
                        {
                            msg.LdrData[0] = deviceID;
                            msg.LdrData[1] = DNT_SYS_CMDS;
                            msg.LdrData[2] = LDR_RUN_MODE;

                            //send the packet, and wait for the response from the device
                            SendMessage2Device(lmMsgSock, deviceID, msg);

                            MessageBox.Show("Download Integrity Error for Device Id " + deviceID + ", Please retry");
                            return false;
                        }
                    }
                }
                System.Threading.Thread.Sleep(2);
            }//while

            // A count of zero after the loop is treated as no usable reply within the wait.
            if (count == 0)
            {
                msg.LdrData[0] = deviceID;
                msg.LdrData[1] = DNT_SYS_CMDS;
                msg.LdrData[2] = LDR_RUN_MODE;

                //send the packet, and wait for the response from the device
                SendMessage2Device(lmMsgSock, deviceID, msg);

                MessageBox.Show("No or Bad Reply from device " + deviceID + ", Please retry");

                return false;
            }

            // This is the number of whole six-byte sectors, the same as integer division. A size
            // of 20 gives (20-2)/6 = 3 sectors covering 18 bytes.
            int blocks = (ladderProgram.LadderSize - ((ladderProgram.LadderSize) % 6)) / 6;
            msg.LdrData[0] = deviceID;
            int offset = 0;


            // Sectors are sent without per-sector acknowledgement. The 5 ms pause paces them, and
            // DeviceProgramMatch checks the whole result afterwards.
            while (blocks > 0)
            {
                msg.LdrData[1] = DNT_DNLOAD_SECTOR;
                msg.LdrData[2] = ladderProgram.LadderBinaryCode[offset];
                msg.LdrData[3] = ladderProgram.LadderBinaryCode[offset + 1];
                msg.LdrData[4] = ladderProgram.LadderBinaryCode[offset + 2];
                msg.LdrData[5] = ladderProgram.LadderBinaryCode[offset + 3];
                msg.LdrData[6] = ladderProgram.LadderBinaryCode[offset + 4];
                msg.LdrData[7] = ladderProgram.LadderBinaryCode[offset + 5];
                offset += 6;

                //send the packet, and wait for the response from the device
                SendMessage2Device(lmMsgSock, deviceID, msg);
                System.Threading.Thread.Sleep(5);
                blocks--;
            }

            // Leftover bytes go in one short sector. With a size of 20, two bytes land in
            // LdrData[2] and [3], and msgLen ends at 4.
            int remaining = ladderProgram.LadderSize % 6;
            msg.LdrData[0] = deviceID;

            if (remaining > 0)
            {
                msg.LdrData[1] = DNT_DNLOAD_SECTOR;
                ushort msgLen = 2;

                // msgLen starts at 2 after the id and command bytes and grows by one per copied
                // byte, so Len tells the device how many bytes of this last sector are real.
                while (remaining-- > 0)
                {
                    msg.LdrData[msgLen++] = ladderProgram.LadderBinaryCode[offset++];
                }

                //send the packet, and wait for the response from the device
                SendMessage2Device(lmMsgSock, deviceID, msg, msgLen);

                System.Threading.Thread.Sleep(5);
            }

            // Reads the device's size and checksum back. A mismatch means the streamed sectors did
            // not all arrive intact.
            if (!DeviceProgramMatch(lmMsgSock, deviceID, ladderProgram.LadderSize, ladderProgram.LadderCheckSum))
            {
                msg.LdrData[0] = deviceID;
                msg.LdrData[1] = DNT_SYS_CMDS;
                msg.LdrData[2] = LDR_RUN_MODE;

                //send the packet, and wait for the response from the device
                SendMessage2Device(lmMsgSock, deviceID, msg);


                MessageBox.Show("Download Program Mismatch. Device ID " + deviceID + ", Please retry");
                return false;
            }



            // Download sub-command 0x04 carries the current local time as day, month, two-digit
            // year, hour and minute.
            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_DNLOAD_CMDS;
            msg.LdrData[2] = 0x04;
            msg.LdrData[3] = (byte)DateTime.Now.Day;
            msg.LdrData[4] = (byte)DateTime.Now.Month;
            // Subtracting 2000 makes the year fit in one byte.
            msg.LdrData[5] = (byte)(DateTime.Now.Year - 2000);
            msg.LdrData[6] = (byte)DateTime.Now.Hour;
            msg.LdrData[7] = (byte)DateTime.Now.Minute;


            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, deviceID, msg);
            System.Threading.Thread.Sleep(4);

            // Up to 9999 passes of at least 2 ms wait for the device to confirm the save.
            count = 10000;
            while ((count = count - 1) != 0)
            {
                if (lmMsgSock.Available > 0)
                {

                    try
                    {
                        lmMsgSock.ReceiveFrom(ldrbytes, SocketFlags.None, ref targetMsgEp);
                    }
                    catch (SocketException){}

                    ByteArrayToStructure(ldrbytes, ref pLdrPacket);

                    // Any reply with 0x04 in byte 2 is taken as the save answer, whatever its
                    // command byte or header.
                    if (pLdrPacket.LdrData[2] == 0x04)
                    {
                        // A zero status in byte 3 is success. The two system sub-commands 0x03 and
                        // 0x02 are then sent with a length of 3 before the loop is left.
                        if (pLdrPacket.LdrData[3] == 0)
                        {
                            msg.LdrData[0] = deviceID;
                            msg.LdrData[1] = DNT_SYS_CMDS;
                            msg.LdrData[2] = 0x03;

                            //send the packet, and wait for the response from the device
                            SendMessage2Device(lmMsgSock, deviceID, msg, 3);
                            System.Threading.Thread.Sleep(5);

                            msg.LdrData[0] = deviceID;
                            msg.LdrData[1] = DNT_SYS_CMDS;
                            msg.LdrData[2] = 0x02;

                            //send the packet, and wait for the response from the device
                            SendMessage2Device(lmMsgSock, deviceID, msg, 3);

                            System.Threading.Thread.Sleep(5);
                            break;
                        }
                        else
                        {
                            // A non-zero save status puts the device back in run mode and aborts.
                            msg.LdrData[0] = deviceID;
                            msg.LdrData[1] = DNT_SYS_CMDS;
                            msg.LdrData[2] = LDR_RUN_MODE;
                            SendMessage2Device(lmMsgSock, deviceID, msg);

                            MessageBox.Show("Download Integrity Error Device ID " + deviceID + ", Please try");

                            return false;
                        }
                    }
                }

                System.Threading.Thread.Sleep(2);
            }


            // On this timeout the device is not sent a run-mode command before returning.
            if (count == 0)
            {
                MessageBox.Show("Timeout Error while saving ladder program on Device ID " + deviceID);
                return false;
            }


            // A final status query and a run-mode command close the sequence. The status reply is
            // not read.
            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_DNLOAD_CMDS;
            msg.LdrData[2] = LDR_DNLOAD_STATUS;

            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, deviceID, msg, 3);

	         System.Threading.Thread.Sleep(5);

            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_SYS_CMDS;
            msg.LdrData[2] = LDR_RUN_MODE;

            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, deviceID, msg);
            System.Threading.Thread.Sleep(10);

            return true;
        }

        /// <summary>
        /// Reads the device's configuration into a DeviceConfiguration and caches CFG1 and CFG2 in
        /// Cfg1Bytes and Cfg2Bytes. Mask and gateway are also read when the firmware is 6.28 or
        /// newer. Returns null if the replies do not all arrive within about 1000 polling passes.
        /// </summary>
        public DeviceConfiguration getDeviceConfiguration(byte DeviceId)
        {
            //clear the incoming buffers
            while (mMsgSock.Available > 0)
            {
                // Stale packets are drained first, so an old reply cannot mark a part as received.
                byte[] flushBytes = new byte[100];
                mMsgSock.Receive(flushBytes);
            }

            queryDeviceConfiguration(DeviceId);

            //check the response from the device
            LDRMsgENet pLdrPacket = new LDRMsgENet();
            byte[] bytes = new byte[100];
            EndPoint targetMsgEp = new IPEndPoint(0, 0);
            DeviceConfiguration devConfig = new DeviceConfiguration();
            Boolean cfg1ack = false;
            Boolean cfg2ack = false;
            Boolean cfg3ack = false;
            Boolean cfg4ack = false;
            
            // Preset to the requested id; the CFG1 reply later replaces it with the id the device
            // reports.
            devConfig.DeviceID = DeviceId.ToString();
            // Drives both the re-send schedule, every 200 passes, and the overall limit of just
            // over 1000 passes.
            int count = 1;

            
            // The last matching table entry supplies the firmware version. If none matches, a
            // default DeviceLocation is used.
            DeviceLocation targetdevice = new DeviceLocation();
            foreach (DeviceLocation tempDevice in Form1.CurrentInstance.nwklistViewDevices)
                if (tempDevice.DeviceId == DeviceId)
                    targetdevice = tempDevice;

            // Below version 6.28 the mask and gateway parts are marked as already received. Only
            // CFG1 and CFG2 are then awaited, and NetworkMask and NetworkGateWay stay unset, which
            // makes DownloadSubnetMask and DownloadGateway return false.
            if (Convert.ToSingle(targetdevice.firmwareVersion, CultureInfo.InvariantCulture) < 6.28)
            {
                cfg3ack = true;
                cfg4ack = true;
            }

            // Each reply type sets its own flag. The loop ends when all four are set, on a range
            // error, or on the pass limit.
            while (!cfg1ack || !cfg2ack || !cfg3ack || !cfg4ack)
            {
                if (mMsgSock.Available > 0)
                {

                    try
                    {
                        mMsgSock.ReceiveFrom(bytes, SocketFlags.None, ref targetMsgEp);
                    }
                    catch (SocketException){}

                    ByteArrayToStructure(bytes, ref pLdrPacket);

                    if ((pLdrPacket).LdrMsgSign == 0xDABA &&
                        (pLdrPacket).SessionID == 0x9A8A7B6B &&
                        (pLdrPacket).Len >= 2)
                    {
                        // CFG1 layout: [2] the low part of the device id, [3] upstream, [4]
                        // downstream, [5] CW15, [6] HostID, and [7] flags together with the id's
                        // hundreds.
                        if ((pLdrPacket).LdrData[1] == (DNT_GET_CFG1 | RESPONCE_MSK))
                        {
                            cfg1ack = true;

                            for (int k = 0; k < 8; k++)
                                Cfg1Bytes[k] = ((pLdrPacket).LdrData[k]);

                            // 0xFF, 0xFE and 0xFD are the special values None, +One and -One.
                            // Lower values are shown as decimal numbers. DownloadConfiguration
                            // maps these strings back to the same bytes.
                            if ((pLdrPacket).LdrData[3] == 0xFF)
                                devConfig.UpStream = "None";
                            else if ((pLdrPacket).LdrData[3] == 0xFE)
                                devConfig.UpStream = "+One";
                            else if ((pLdrPacket).LdrData[3] == 0xFD)
                                devConfig.UpStream = "-One";
                            else if ((pLdrPacket).LdrData[3] < 0xFD)
                                devConfig.UpStream = (pLdrPacket).LdrData[3].ToString();
                            else
                            {
                                MessageBox.Show("UpStream Range Error");
                                // This break leaves the polling loop, not just the if, so the
                                // partly filled configuration is returned.
                                break;
                            }

                            if ((pLdrPacket).LdrData[4] == 0xFF)
                                devConfig.DownStream = "None";
                            else if ((pLdrPacket).LdrData[4] == 0xFE)
                                devConfig.DownStream = "+One";
                            else if ((pLdrPacket).LdrData[4] == 0xFD)
                                devConfig.DownStream = "-One";
                            else if ((pLdrPacket).LdrData[4] < 0xFD)
                                devConfig.DownStream = (pLdrPacket).LdrData[4].ToString();
                            else
                            {
                                MessageBox.Show("DownStream Range Error");
                                break;
                            }

                            devConfig.CW15 = (pLdrPacket).LdrData[5].ToString();

                            if ((pLdrPacket).LdrData[6] == 0xFF)
                                devConfig.HostID = "None";
                            else
                                devConfig.HostID = (pLdrPacket).LdrData[6].ToString();

                            // Bit 0 of byte 7 becomes CB14 and bit 1 becomes NetworkIO, stored as
                            // the strings "true" and "false".
                            if (((pLdrPacket).LdrData[7] & 0x01) > 0)
                                devConfig.CB14 = "true";
                            else
                                devConfig.CB14 = "false";

                            if (((pLdrPacket).LdrData[7] & 0x02) > 0)
                                devConfig.NetworkIO = "true";
                            else
                                devConfig.NetworkIO = "false";

                            // Bits 2-3 of byte 7 give the hundreds. For example, [2]=25 and
                            // [7]=0x04 give 25 + 1*100 = 125.
                            devConfig.DeviceID = ((pLdrPacket).LdrData[2] +
                                (((pLdrPacket).LdrData[7] >> 2) & 0x03) * 100).ToString();

                            // A mismatch only warns; parsing continues with the id the device
                            // reports.
                            if (DeviceId != Convert.ToInt16(devConfig.DeviceID))
                                MessageBox.Show("Device IP address configuration (." + devConfig.DeviceID.ToString() +
                                    ") mismatch with the current IP address (." + DeviceId.ToString() +
                                    ")." + "\nPlease cycle the power on the device to make the config address take effect", "Device IP Missmatch");

                        }
                        else if ((pLdrPacket).LdrData[1] == (DNT_GET_CFG2 | RESPONCE_MSK))
                        {
                            // CFG2 layout: [2] merge branch, [3] and [4] left and right divert
                            // branches, and [5..7] the network prefix with its first part in [7].
                            cfg2ack = true;
                            for (int k = 0; k < 8; k++)
                                Cfg2Bytes[k] = ((pLdrPacket).LdrData[k]);

                            // Unlike upstream and downstream, only 0xFF has a name here. 0xFD and
                            // 0xFE fall into the range-error branch, which also leaves the polling
                            // loop.
                            if (((pLdrPacket).LdrData[2]) == 0xFF)
                                devConfig.MergeBranch = "None";
                            else if ((pLdrPacket).LdrData[2] < 0xfd)
                                devConfig.MergeBranch = (pLdrPacket).LdrData[2].ToString();
                            else
                            {
                                MessageBox.Show("Merge Branch Range Error");
                                break;
                            }

                            if (((pLdrPacket).LdrData[3]) == 0xFF)
                                devConfig.DivertLBranch = "None";
                            else if ((pLdrPacket).LdrData[3] < 0xfd)
                                devConfig.DivertLBranch = (pLdrPacket).LdrData[3].ToString();
                            else
                            {
                                MessageBox.Show("Divert Left Range Error");
                                break;
                            }

                            if (((pLdrPacket).LdrData[4]) == 0xFF)
                                devConfig.DivertRBranch = "None";
                            else if ((pLdrPacket).LdrData[4] < 0xfd)
                                devConfig.DivertRBranch = (pLdrPacket).LdrData[4].ToString();
                            else
                            {
                                MessageBox.Show("Divert Right Range Error");
                                break;
                            }

                            IPEndPoint tempRemoteEP = (IPEndPoint)targetMsgEp;
                            byte[] address = tempRemoteEP.Address.GetAddressBytes();

                            // The prefix is read in reverse byte order: [7], [6] and [5] become
                            // the first, second and third parts of a three-part string.
                            devConfig.NetworkIP = ((pLdrPacket).LdrData[7] + "." +
                                (pLdrPacket).LdrData[6] + "." + (pLdrPacket).LdrData[5]);

                            // The configured prefix is compared with the first three bytes of the
                            // address the reply actually came from. A difference only triggers a
                            // warning.
                            if (((pLdrPacket).LdrData[7] != address[0]) ||
                                ((pLdrPacket).LdrData[6] != address[1]) ||
                                ((pLdrPacket).LdrData[5] != address[2]))
                                MessageBox.Show("Device " + DeviceId.ToString() + " IP address configuration (" + devConfig.NetworkIP +
                                    ") mismatch with the current IP address (" + address[0].ToString() + "." + address[1].ToString() + "." +
                                    address[2].ToString() + ")." + "\nPlease cycle the power on the device to make the config address take effect", "Device IP Missmatch");
                        }

                        else if (((pLdrPacket).LdrData[1] == (DNT_GET_NET_MASK | RESPONCE_MSK)) && (!cfg3ack))
                        {
                            cfg3ack = true;
                            devConfig.NetworkMask = (pLdrPacket).LdrData[5] + "." +
                                (pLdrPacket).LdrData[4] + "." + (pLdrPacket).LdrData[3] + "." +
                                (pLdrPacket).LdrData[2];
                        }
                        else if (((pLdrPacket).LdrData[1] == (DNT_GET_NET_GATE | RESPONCE_MSK)) && (!cfg4ack))
                        {
                            cfg4ack = true;
                            devConfig.NetworkGateWay = (pLdrPacket).LdrData[5] + "." + (pLdrPacket).LdrData[4] + "." +
                                (pLdrPacket).LdrData[3] + "." + (pLdrPacket).LdrData[2];
                        }


                    }
                }


                // At passes 200, 400, 600, 800 and 1000, only the parts still missing are queried
                // again.
                if (count % 200 == 0)
                {
                    LDRMsgENet queryConfigMsg = new LDRMsgENet();

                    if (!cfg1ack)
                    {
                        //send the packet, and wait for the response from the device

                        queryConfigMsg.LdrData = new byte[8];

                        queryConfigMsg.LdrData[0] = DeviceId;
                        queryConfigMsg.LdrData[1] = DNT_GET_CFG1;
                        SendMessage2Device(mMsgSock, DeviceId, queryConfigMsg);

                        System.Threading.Thread.Sleep(1);
                    }
                    if (!cfg2ack)
                    {

                        queryConfigMsg = new LDRMsgENet();
                        queryConfigMsg.LdrData = new byte[8];

                        queryConfigMsg.LdrData[0] = DeviceId;
                        queryConfigMsg.LdrData[1] = DNT_GET_CFG2;
                        SendMessage2Device(mMsgSock, DeviceId, queryConfigMsg);

                        System.Threading.Thread.Sleep(1);
                    }
                    if (!cfg3ack)
                    {
                        queryConfigMsg = new LDRMsgENet();
                        queryConfigMsg.LdrData = new byte[8];

                        queryConfigMsg.LdrData[0] = DeviceId;
                        queryConfigMsg.LdrData[1] = DNT_GET_NET_MASK;
                        SendMessage2Device(mMsgSock, DeviceId, queryConfigMsg);

                        System.Threading.Thread.Sleep(1);
                    }
                    if (!cfg4ack)
                    {
                        queryConfigMsg = new LDRMsgENet();
                        queryConfigMsg.LdrData = new byte[8];

                        queryConfigMsg.LdrData[0] = DeviceId;
                        queryConfigMsg.LdrData[1] = DNT_GET_NET_GATE;
                        SendMessage2Device(mMsgSock, DeviceId, queryConfigMsg);

                        System.Threading.Thread.Sleep(1);
                    }
                }

                // Post-increment compares the old value, so the loop gives up on the pass after
                // count reaches 1001.
                if ((count++) > 1000)
                {
                    // A null result is how callers such as DownloadIPConfiguration detect a failed
                    // read.
                    devConfig = null;
                    break;
                }

                System.Threading.Thread.Sleep(1);
            }//while

            // A range-error break can also reach this point with parts missing, and the warning is
            // then shown while the partial configuration is returned.
            if (!cfg1ack || !cfg2ack || !cfg3ack || !cfg4ack)
                MessageBox.Show("Device " + DeviceId.ToString() + " Error: Unable to Query Configuraion", "Deploy3G");

            return devConfig;
        }


        /// <summary>
        /// Accepts only digits and spaces, so an empty string passes. No range is checked: "300"
        /// passes, and a following Convert.ToByte then throws OverflowException.
        /// </summary>
        public bool IsNumeric(string str)
        {
            foreach (char c in str)
            {
                if ((c < '0' || c > '9') && (c != ' '))
                    return false;
            }

            return true;
        }


        /// <summary>
        /// Writes new address settings. The prefix and id group go through a private socket; mask
        /// and gateway follow on the shared one. Current values fill every field left empty.
        /// Returns false if the current configuration cannot be read or any step is not
        /// acknowledged.
        /// </summary>
        public Boolean DownloadIPConfiguration(DeviceLocation dlc, string[] szIP, string[] szMask, string[] szGateway)
        {
            // This read also refreshes Cfg1Bytes and Cfg2Bytes, which supply the defaults below.
            DeviceConfiguration currDeviceConfig = getDeviceConfiguration((byte)dlc.DeviceId);
            if (currDeviceConfig == null)
                return false;            

            //bind message socket
            IPEndPoint localMsgEp = new IPEndPoint(hostIP, 0);

            // Create the ethernet messaging socket
            using Socket lmMsgSock = new Socket(localMsgEp.Address.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
            lmMsgSock.Bind(localMsgEp);


            // ----------- send router IP
            // start
            LDRMsgENet msg = new LDRMsgENet();

            // Program mode is entered first, and the 3 ms pause lets the device switch before the
            // write.
            msg.LdrData = new byte[8];
            msg.LdrData[0] = (byte)dlc.DeviceId;
            msg.LdrData[1] = DNT_SYS_CMDS;
            msg.LdrData[2] = LDR_PROGRAM_MODE;

            SendMessage2Device(lmMsgSock, (byte)dlc.DeviceId, msg);
            System.Threading.Thread.Sleep(3);

            msg.LdrData[0] = (byte)dlc.DeviceId;
            // Command 0x3A uses the same byte layout as the CFG2 reply. The two divert-branch
            // bytes are passed through unchanged from Cfg2Bytes[3] and [4].
            msg.LdrData[1] = 0x3A;
            
            msg.LdrData[2] = Cfg2Bytes[3];
            msg.LdrData[3] = Cfg2Bytes[4];
            // szIP[1] to szIP[3] fill bytes 4 to 6, the reply positions of the third, second and
            // first prefix parts. An empty entry keeps the byte the device last reported at that
            // position. A non-numeric or over-255 entry makes Convert.ToByte throw.
            msg.LdrData[4] = szIP[1].Length > 0 ? Convert.ToByte(szIP[1]) : Cfg2Bytes[5];
            msg.LdrData[5] = szIP[2].Length > 0 ? Convert.ToByte(szIP[2]) : Cfg2Bytes[6];
            msg.LdrData[6] = szIP[3].Length > 0 ? Convert.ToByte(szIP[3]) : Cfg2Bytes[7];

            // szIP[0] picks the hundreds group of the device id as 0, 1 or 2. Any other text keeps
            // the group from bits 2-3 of the last CFG1 flags byte.
            if (szIP[0] == "2XX")
                msg.LdrData[7] = 2;
            else if (szIP[0] == "1XX")
                msg.LdrData[7] = 1;
            else if (szIP[0] == "0XX")
                msg.LdrData[7] = 0;
            else
                msg.LdrData[7] = (byte)((Cfg1Bytes[7] >> 2) & 0x03);

            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, (byte)dlc.DeviceId, msg);


           
           // RunModeOnExit true puts the device back in run mode once the prefix is acknowledged,
           // before mask and gateway are sent.
           if (!CheckCFGResponse(lmMsgSock, (byte)dlc.DeviceId, 0x3A, true))
               return false;


           // Mask and gateway are written only after the prefix succeeded. Either helper returns
           // false when the device did not report that value.
           if (!DownloadSubnetMask(currDeviceConfig, szMask, (byte)dlc.DeviceId))
               return false;



            return DownloadGateway(currDeviceConfig, szGateway, (byte)dlc.DeviceId);
        }

        public Boolean DownloadSubnetMask(DeviceConfiguration config, string[] subnetMask, byte DevID)
        {
            // A null mask means it was not read, as happens below firmware 6.28, so nothing is
            // sent.
            if (config.NetworkMask == null)
                return false;

            LDRMsgENet msg = new LDRMsgENet();

            msg.LdrData = new byte[8];
            msg.LdrData[0] = DevID;
            msg.LdrData[1] = 0x45;

            // Needs at least four dot-separated parts, as produced by getDeviceConfiguration.
            string[] buildIP = config.NetworkMask.Split('.');
            // The array is cloned so that replacing "n" entries does not alter the caller's array.
            subnetMask = (string[])subnetMask.Clone();

            // An "n" entry is replaced by the current value. An empty entry falls back to the same
            // value in the lines below.
            for (int i = 0; i < 4; i++)
                if(subnetMask[i] == "n")
                    subnetMask[i] = buildIP[i];

            msg.LdrData[2] = subnetMask[3].Length > 0 ? Convert.ToByte(subnetMask[3]) : Convert.ToByte(buildIP[3]);
            msg.LdrData[3] = subnetMask[2].Length > 0 ? Convert.ToByte(subnetMask[2]) : Convert.ToByte(buildIP[2]);
            msg.LdrData[4] = subnetMask[1].Length > 0 ? Convert.ToByte(subnetMask[1]) : Convert.ToByte(buildIP[1]);
            msg.LdrData[5] = subnetMask[0].Length > 0 ? Convert.ToByte(subnetMask[0]) : Convert.ToByte(buildIP[0]);

            SendMessage2Device(mMsgSock, DevID, msg);
            System.Threading.Thread.Sleep(0);

            // The device stays in program mode after the mask because the gateway write follows.
            return CheckCFGResponse(mMsgSock, DevID, 0x45, false);
        }

        public Boolean DownloadGateway(DeviceConfiguration config, string[] gateway, byte DevID)
        {
            // As with the mask, a null gateway means it was not read, and nothing is sent.
            if (config.NetworkGateWay == null)
                return false;

            LDRMsgENet msg = new LDRMsgENet();

            msg.LdrData = new byte[8];
            msg.LdrData[0] = DevID;
            msg.LdrData[1] = 0x47;

            string[] buildIP = config.NetworkGateWay.Split('.');
            // Cloned for the same reason as in DownloadSubnetMask: "n" entries are resolved
            // without touching the caller's array.
            gateway = (string[])gateway.Clone();

            for (int i = 0; i < 4; i++)
                if (gateway[i] == "n")
                    gateway[i] = buildIP[i];

            // Same reversed order as the mask: gateway[3] goes to byte 2 and gateway[0] to byte 5.
            msg.LdrData[2] = gateway[3].Length > 0 ? Convert.ToByte(gateway[3]) : Convert.ToByte(buildIP[3]);
            msg.LdrData[3] = gateway[2].Length > 0 ? Convert.ToByte(gateway[2]) : Convert.ToByte(buildIP[2]);
            msg.LdrData[4] = gateway[1].Length > 0 ? Convert.ToByte(gateway[1]) : Convert.ToByte(buildIP[1]);
            msg.LdrData[5] = gateway[0].Length > 0 ? Convert.ToByte(gateway[0]) : Convert.ToByte(buildIP[0]);

            SendMessage2Device(mMsgSock, DevID, msg);
            System.Threading.Thread.Sleep(1);

            // The gateway is the last write of the sequence, so the device is returned to run mode
            // once it is acknowledged.
            return CheckCFGResponse(mMsgSock, DevID, 0x47, true);
        }

        /// <summary>
        /// Writes a whole DeviceConfiguration back to the device: general settings with command 57,
        /// then branches and prefix with 0x3A, then mask and gateway when the firmware is 6.28 or
        /// newer. Returns false as soon as an awaited acknowledgement fails.
        /// </summary>
        public Boolean DownloadConfiguration(DeviceConfiguration currDeviceConfig, byte DevID)
        {
            IPEndPoint localMsgEp = new IPEndPoint(hostIP, 0);
            // Create the ethernet messaging socket
            using Socket lmMsgSock = new Socket(localMsgEp.Address.AddressFamily, SocketType.Dgram, ProtocolType.Udp);
            // A private socket keeps the acknowledgements for this sequence apart from the shared
            // socket's queue.
            lmMsgSock.Bind(localMsgEp);


            LDRMsgENet msg = new LDRMsgENet();

            msg.LdrData = new byte[8];
            msg.LdrData[0] = DevID;
            msg.LdrData[1] = DNT_SYS_CMDS;
            msg.LdrData[2] = LDR_PROGRAM_MODE;

            SendMessage2Device(lmMsgSock, DevID, msg);
            System.Threading.Thread.Sleep(3);

            msg.LdrData[0] = DevID;
            // The byte order of command 57 differs from the CFG1 reply: HostID, merge branch,
            // upstream, downstream, CW15, flags. No acknowledgement is awaited for this packet,
            // only the 3 ms pause after it.
            msg.LdrData[1] = 57;

            // Comparisons go through ToUpper, so "none" and "None" both map to 0xFF. Text that is
            // neither "None" nor numeric also becomes 0xFF.
            if(currDeviceConfig.HostID.ToUpper() == "NONE")
                msg.LdrData[2] = 0xFF;
            else if(IsNumeric(currDeviceConfig.HostID))
                msg.LdrData[2] = Convert.ToByte(currDeviceConfig.HostID);
            else
                msg.LdrData[2] = 0xFF;


            if ((currDeviceConfig.MergeBranch.ToUpper() == "NONE") || (!IsNumeric(currDeviceConfig.MergeBranch)))
                msg.LdrData[3] = 0xFF;
            else
                msg.LdrData[3] = Convert.ToByte(currDeviceConfig.MergeBranch);


            // The inverse of the CFG1 decoding: "+One" becomes 0xFE and "-One" becomes 0xFD.
            if(currDeviceConfig.UpStream.ToUpper() == "NONE")
                msg.LdrData[4] = 0xFF;
            else if(currDeviceConfig.UpStream.ToUpper() == "+ONE")
                msg.LdrData[4] = 0xFE;
            else if(currDeviceConfig.UpStream.ToUpper() == "-ONE")
                msg.LdrData[4] = 0xFD;
            else if(IsNumeric(currDeviceConfig.UpStream))
                msg.LdrData[4] = Convert.ToByte(currDeviceConfig.UpStream);
            else
                msg.LdrData[4] = 0xFF;

            if(currDeviceConfig.DownStream.ToUpper() == "NONE")
                msg.LdrData[5] = 0xFF;
            else if(currDeviceConfig.DownStream.ToUpper() == "+ONE")
                msg.LdrData[5] = 0xFE;
            else if(currDeviceConfig.DownStream.ToUpper() == "-ONE")
                msg.LdrData[5] = 0xFD;
            else if(IsNumeric(currDeviceConfig.DownStream))
                msg.LdrData[5] = Convert.ToByte(currDeviceConfig.DownStream);
            else
                msg.LdrData[5] = 0xFF;

            // CW15 has no named values and is converted directly, so non-numeric text throws.
            msg.LdrData[6] = Convert.ToByte(currDeviceConfig.CW15);

            // The flags byte is rebuilt from zero, so any other bits the device reported are not
            // written back.
            msg.LdrData[7] = 0x00;

            if (currDeviceConfig.CB14 == "true")
                msg.LdrData[7] |= 0x01;

            if (currDeviceConfig.NetworkIO == "true")
                msg.LdrData[7] |= 0x02;


            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, DevID, msg);
            System.Threading.Thread.Sleep(3);


            msg.LdrData[0] = DevID;
            // Same layout as the CFG2 reply. The prefix parts are written reversed and byte 7
            // holds only the hundreds group of the device id.
            msg.LdrData[1] = 0x3A;

            if ((currDeviceConfig.DivertLBranch.ToUpper() == "NONE") || 
                (!IsNumeric(currDeviceConfig.DivertLBranch)))
                msg.LdrData[2] = 0xFF;
            else
                msg.LdrData[2] = Convert.ToByte(currDeviceConfig.DivertLBranch);


            if ((currDeviceConfig.DivertRBranch.ToUpper() == "NONE") ||
                (!IsNumeric(currDeviceConfig.DivertRBranch)))
                msg.LdrData[3] = 0xFF;
            else
                msg.LdrData[3] = Convert.ToByte(currDeviceConfig.DivertRBranch);

            // NetworkIP must have at least three parts; the first part goes to byte 6 and the
            // third to byte 4.
            string[] buildIP = currDeviceConfig.NetworkIP.Split('.');
            
            msg.LdrData[4] = Convert.ToByte(buildIP[2]);
            msg.LdrData[5] = Convert.ToByte(buildIP[1]);
            msg.LdrData[6] = Convert.ToByte(buildIP[0]);
            msg.LdrData[7] = Convert.ToByte(currDeviceConfig.DeviceID);

            // Converts the id to its hundreds group: 125 gives 1 and 210 gives 2. Ids above 255
            // have already made Convert.ToByte throw.
            if (msg.LdrData[7] > 199)
                msg.LdrData[7] = 0x02;
            else if (msg.LdrData[7] > 99)
                msg.LdrData[7] = 0x01;
            else
                msg.LdrData[7] = 0x00;




            // Firmware below 6.28 in the shared device table selects the shorter sequence, which
            // skips the mask and gateway writes.
            Boolean installBaseVersion = false;
            foreach (DeviceLocation device in Form1.CurrentInstance.nwklistViewDevices)
                if (device.DeviceId == DevID && Convert.ToSingle(device.firmwareVersion, CultureInfo.InvariantCulture) < 6.28)
                    installBaseVersion = true;

            //send the packet, and wait for the response from the device
            SendMessage2Device(lmMsgSock, DevID, msg);

            // For the shorter sequence the device returns to run mode right after this
            // acknowledgement; otherwise it stays in program mode for the writes that follow.
            if (!CheckCFGResponse(lmMsgSock, DevID, 0x3A, installBaseVersion))
                return false;


            if (!installBaseVersion)
            {
                msg.LdrData[0] = DevID;
                msg.LdrData[1] = 0x45;

                try
                {
                    buildIP = currDeviceConfig.NetworkMask.Split('.');
                }
                catch (NullReferenceException)
                {
                    buildIP = "255.255.255.0".Split('.');
                }
                // Reversed as in DownloadSubnetMask: the last part goes to byte 2.
                msg.LdrData[2] = Convert.ToByte(buildIP[3]);
                msg.LdrData[3] = Convert.ToByte(buildIP[2]);
                msg.LdrData[4] = Convert.ToByte(buildIP[1]);
                msg.LdrData[5] = Convert.ToByte(buildIP[0]);

                //send the packet, and wait for the response from the device
                SendMessage2Device(lmMsgSock, DevID, msg);
                System.Threading.Thread.Sleep(0);

                if (!CheckCFGResponse(lmMsgSock, DevID, 0x45, false))
                    return false;

                msg.LdrData[0] = DevID;
                msg.LdrData[1] = 0x47;

                try
                {
                    buildIP = currDeviceConfig.NetworkGateWay.Split('.');
                }
                catch (NullReferenceException)
                {
                    // The gateway fallback appends ".1" to the three-part prefix, so "a.b.c"
                    // becomes "a.b.c.1".
                    buildIP = (currDeviceConfig.NetworkIP + ".1").Split('.');
                }
                msg.LdrData[2] = Convert.ToByte(buildIP[3]);
                msg.LdrData[3] = Convert.ToByte(buildIP[2]);
                msg.LdrData[4] = Convert.ToByte(buildIP[1]);
                msg.LdrData[5] = Convert.ToByte(buildIP[0]);

                //send the packet, and wait for the response from the device
                SendMessage2Device(lmMsgSock, DevID, msg);
                System.Threading.Thread.Sleep(1);

                // The gateway acknowledgement ends the sequence and returns the device to run
                // mode.
                return CheckCFGResponse(lmMsgSock, DevID, 0x47, true);
            }

            return true;
        }

        /// <summary>
        /// Waits up to 500 ms of wall-clock time for the acknowledgement of MsgType; for 0x45 it
        /// expects a command byte of 0xC5 with a zero status in byte 2. Any failure sends a
        /// run-mode command and returns false. Success sends run mode only when RunModeOnExit is
        /// true.
        /// </summary>
        Boolean CheckCFGResponse(Socket mMsgSock, byte DevID, int MsgType, Boolean RunModeOnExit)
        {
            byte[] bytes = new byte[100];
            EndPoint targetMsgEp = new IPEndPoint(0, 0);
            LDRMsgENet pLdrPacket = new LDRMsgENet();

            // The timeout is measured in elapsed time rather than passes, and the loop polls
            // without sleeping.
            DateTime startTime = DateTime.Now;


            LDRMsgENet msg = new LDRMsgENet();
            msg.LdrData = new byte[8];

            do
            {
                if (mMsgSock.Available > 0)
                {

                    try //receive packets from any IP or network
                    {
                        mMsgSock.ReceiveFrom(bytes, SocketFlags.None, ref targetMsgEp);
                    }
                    catch (SocketException){}

                    ByteArrayToStructure(bytes, ref pLdrPacket);

                    if (pLdrPacket.LdrMsgSign == 0xDABA &&
                        pLdrPacket.SessionID == 0x9A8A7B6B &&
                        pLdrPacket.Len >= 2)
                    {
                        // The status byte must be zero in a reply to this exact command; other
                        // valid replies keep the loop waiting.
                        if (pLdrPacket.LdrData[1] == (MsgType | RESPONCE_MSK) && pLdrPacket.LdrData[2] == 0x00)
                            break;
                        // Status 0x94 in byte 2 is treated as a save failure whatever the command
                        // byte. It is the only failure that shows a message.
                        if (pLdrPacket.LdrData[2] == 0x94)
                        {
                            msg.LdrData[0] = DevID;
                            msg.LdrData[1] = DNT_SYS_CMDS;
                            msg.LdrData[2] = LDR_RUN_MODE;
                            SendMessage2Device(mMsgSock, DevID, msg);

                            MessageBox.Show("Device " + DevID.ToString() + " Error Saving Configuration, try again");
                            return false;
                        }

                    }
                }

                TimeSpan ts = DateTime.Now - startTime;

                // On timeout the device is sent back to run mode and false is returned without a
                // message.
                if (ts.TotalMilliseconds > 500)
                {
                    msg.LdrData[0] = DevID;
                    msg.LdrData[1] = DNT_SYS_CMDS;
                    msg.LdrData[2] = LDR_RUN_MODE;
                    SendMessage2Device(mMsgSock, DevID, msg);

                    return false;
                }

            } while (true);

            // Callers pass false when more configuration writes follow, so the device stays in
            // program mode between them.
            if (RunModeOnExit)
            {
                msg.LdrData[0] = DevID;
                msg.LdrData[1] = DNT_SYS_CMDS;
                msg.LdrData[2] = LDR_RUN_MODE;
                SendMessage2Device(mMsgSock, DevID, msg);

                System.Threading.Thread.Sleep(1);
            }

            return true;
        }

        public void queryDeviceStatus(Socket mMsgSock, ref byte[] stream, DeviceLocation deviceLocation)
        {
            //check the response from the device
            LDRMsgENet pLdrPacket = new LDRMsgENet();
            // Sends the system sub-command 0x09, waits about 1 ms, then drains whatever has
            // arrived. A reply that comes later is not seen by this call.
            byte[] bytes = new byte[100];
            EndPoint targetMsgEp = new IPEndPoint(0, 0);

            LDRMsgENet msg = new LDRMsgENet();

            msg.LdrData = new byte[8];
            // Convert.ToByte throws if the table id is above 255.
            msg.LdrData[0] = Convert.ToByte(deviceLocation.DeviceId);
            msg.LdrData[1] = DNT_SYS_CMDS;
            msg.LdrData[2] = 0x09;
            SendMessage2Device(mMsgSock, Convert.ToByte(deviceLocation.DeviceId), msg);
            System.Threading.Thread.Sleep(1);

            while (mMsgSock.Available > 0)
            {
                try
                {
                    mMsgSock.ReceiveFrom(bytes, SocketFlags.None, ref targetMsgEp);
                }
                catch (SocketException) {}


                ByteArrayToStructure(bytes, ref pLdrPacket);

                // The last 0xBC reply drained wins. If none arrived, stream keeps its previous
                // contents.
                if (pLdrPacket.LdrData[1] == (DNT_SYS_CMDS | RESPONCE_MSK))
                {
                    // stream is set to the reply's own LdrData array rather than a copy, so the
                    // caller sees all eight bytes as received.
                    stream = pLdrPacket.LdrData;
                }
            }
        }

        public void ResetDevice(Socket socket, DeviceLocation deviceLocation)
        {
            // Sends command 0x40 with two fixed data bytes through mMsgSock and does not wait for
            // a reply.
            LDRMsgENet msg = new LDRMsgENet();
            msg.LdrData = new byte[8];
            msg.LdrData[0] = Convert.ToByte(deviceLocation.DeviceId);
            msg.LdrData[1] = 0x40;
            msg.LdrData[2] = 96;
            msg.LdrData[3] = 166;

            SendMessage2Device(mMsgSock, Convert.ToByte(deviceLocation.DeviceId), msg);
            System.Threading.Thread.Sleep(1);
        }

        public void ForceOutput(Socket socket, byte[] data, DeviceLocation deviceLocation)
        {
            // Sends command 0x49 with two fixed bytes followed by the first two bytes of data,
            // through mMsgSock. data must hold at least two bytes, or indexing throws.
            LDRMsgENet msg = new LDRMsgENet();
            msg.LdrData = new byte[8];
            msg.LdrData[0] = Convert.ToByte(deviceLocation.DeviceId);
            msg.LdrData[1] = 0x49;
            msg.LdrData[2] = 75;
            msg.LdrData[3] = 225;
            msg.LdrData[4] = data[0];
            msg.LdrData[5] = data[1];

            SendMessage2Device(mMsgSock, Convert.ToByte(deviceLocation.DeviceId), msg);
            System.Threading.Thread.Sleep(1);
        }

        public void SwitchToProgramMode(byte deviceID)
        {
            // The same program-mode packet that the download and configuration writers send, with
            // a 10 ms pause so the device can switch before the next command.
            LDRMsgENet msg = new LDRMsgENet();
            msg.LdrData = new byte[8];

            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_SYS_CMDS;
            msg.LdrData[2] = LDR_PROGRAM_MODE;

            //send the packet, and wait for the response from the device
            SendMessage2Device(mMsgSock, deviceID, msg);
            System.Threading.Thread.Sleep(10);
        }

        public void SwitchToRunMode(byte deviceID)
        {
            // The same run-mode packet that the error paths send. No acknowledgement is read; the
            // 10 ms pause only spaces it from the next command.
            LDRMsgENet msg = new LDRMsgENet();

            msg.LdrData = new byte[8];
            msg.LdrData[0] = deviceID;
            msg.LdrData[1] = DNT_SYS_CMDS;
            msg.LdrData[2] = LDR_RUN_MODE;

            //send the packet, and wait for the response from the device
            SendMessage2Device(mMsgSock, deviceID, msg);
            System.Threading.Thread.Sleep(10);
        }
        #endregion

    }
}
