// A stand-in for one networked ladder unit, a device that is not rebuilt here: it answers
// Deploy3G's UDP messages on 127.0.0.ID:44818 as a unit would, holding the settings and the
// program it is sent. It runs no ladder program; its outputs are the ones forced on it.
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace LadderUnitStub
{
    public class LadderUnit : IDisposable
    {
        public readonly int Address;
        public readonly int Firmware;   // major * 100 + minor: 6.29 is 629
        public byte Inputs;

        // The settings a unit reports: what it was last sent.
        public int DeviceID;
        public byte UpStream = 0xFD, DownStream = 0xFE, MergeBranch = 0xFF, DivertLBranch = 0xFF, DivertRBranch = 0xFF, HostID = 0xFF, CW15 = 0;
        public bool CB14 = true, RemoteIO = true;
        public byte[] NetworkIP = { 127, 0, 0 };
        public byte[] NetworkMask = { 255, 255, 255, 0 };
        public byte[] NetworkGateWay = { 127, 0, 0, 1 };

        public bool ProgramMode, DownloadOpen;
        public List<byte> Program = new List<byte>();
        public byte ForcedMask, ForcedLevels;
        int announcedSize, announcedCheckSum;

        Socket socket;
        Thread thread;

        public LadderUnit(int id, int firmware = 629, byte inputs = 0)
        {
            Address = DeviceID = id;
            Firmware = firmware;
            Inputs = inputs;
            socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            socket.Bind(new IPEndPoint(new IPAddress(new byte[] { 127, 0, 0, (byte)id }), 44818));
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        /// <summary>
        /// The sum of (byte + 1) over the program held, less one, in 16 bits.
        /// </summary>
        public int CheckSum
        {
            get
            {
                int sum = 0;
                foreach (byte b in Program)
                    sum += b + 1;
                return (sum - 1) & 0xFFFF;
            }
        }

        void Serve()
        {
            byte[] packet = new byte[100];
            EndPoint sender = new IPEndPoint(IPAddress.Any, 0);
            while (true)
            {
                int length;
                try
                {
                    length = socket.ReceiveFrom(packet, ref sender);
                }
                catch (SocketException) { continue; }
                catch (ObjectDisposedException) { return; }

                if (length < 16 || BitConverter.ToUInt16(packet, 0) != 0xDABA || BitConverter.ToUInt32(packet, 4) != 0x9A8A7B6B)
                    continue;
                byte[] data = new byte[8];
                Array.Copy(packet, 8, data, 0, 8);
                byte[] reply;
                lock (this)
                    reply = Handle(data, BitConverter.ToUInt16(packet, 2));
                if (reply == null)
                    continue;

                byte[] answer = new byte[16];
                BitConverter.GetBytes((ushort)0xDABA).CopyTo(answer, 0);
                BitConverter.GetBytes((ushort)8).CopyTo(answer, 2);
                BitConverter.GetBytes(0x9A8A7B6B).CopyTo(answer, 4);
                reply.CopyTo(answer, 8);
                socket.SendTo(answer, sender);
            }
        }

        byte[] Handle(byte[] d, int len)
        {
            byte[] r = new byte[8];
            r[0] = d[0];
            r[1] = (byte)(d[1] | 0x80);
            r[2] = d[2];
            switch (d[1])
            {
                case 0x3F:
                    if (d[2] == 0x03)
                    {
                        r[3] = (byte)Program.Count; r[4] = (byte)(Program.Count >> 8);
                        r[5] = (byte)CheckSum; r[6] = (byte)(CheckSum >> 8);
                        r[7] = (byte)((ProgramMode ? 1 : 0) | (DownloadOpen ? 2 : 0));
                        return r;
                    }
                    if (d[2] == 0x01 && ProgramMode)
                    {
                        announcedSize = d[3] | d[4] << 8;
                        announcedCheckSum = d[5] | d[6] << 8;
                        Program.Clear();
                        DownloadOpen = true;
                    }
                    if (d[2] == 0x04)
                    {
                        r[3] = (byte)(DownloadOpen && Program.Count == announcedSize && CheckSum == announcedCheckSum ? 0 : 1);
                        DownloadOpen = false;
                        return r;
                    }
                    return null;
                case 0x3E:
                    for (int i = 2; i < len && i < 8; i++)
                        Program.Add(d[i]);
                    return null;
                case 0x3C:
                    if (d[2] == 0x08) ProgramMode = true;
                    if (d[2] == 0x07) ProgramMode = false;
                    if (d[2] != 0x09)
                        return null;
                    r[3] = Inputs;
                    r[4] = (byte)(ForcedMask & ForcedLevels);
                    return r;
                case 0x36:
                    r[2] = (byte)(Firmware % 100);
                    r[3] = (byte)(Firmware / 100);
                    return r;
                case 0x37:
                    r[2] = (byte)(DeviceID % 100);
                    r[3] = UpStream; r[4] = DownStream; r[5] = CW15; r[6] = HostID;
                    r[7] = (byte)((CB14 ? 1 : 0) | (RemoteIO ? 2 : 0) | (DeviceID / 100) << 2);
                    return r;
                case 0x38:
                    r[2] = MergeBranch; r[3] = DivertLBranch; r[4] = DivertRBranch;
                    r[5] = NetworkIP[2]; r[6] = NetworkIP[1]; r[7] = NetworkIP[0];
                    return r;
                case 0x39:
                    HostID = d[2]; MergeBranch = d[3]; UpStream = d[4]; DownStream = d[5]; CW15 = d[6];
                    CB14 = (d[7] & 1) != 0;
                    RemoteIO = (d[7] & 2) != 0;
                    return null;
                case 0x3A:
                    DivertLBranch = d[2]; DivertRBranch = d[3];
                    NetworkIP = new byte[] { d[6], d[5], d[4] };
                    DeviceID = d[7] * 100 + DeviceID % 100;
                    r[2] = 0x00;
                    return r;
                case 0x45:
                case 0x46:
                case 0x47:
                case 0x48:
                    if (Firmware < 628)
                        return null;
                    byte[] octets = (d[1] <= 0x46) ? NetworkMask : NetworkGateWay;
                    if ((d[1] & 1) == 1)
                    {
                        for (int i = 0; i < 4; i++)
                            octets[3 - i] = d[2 + i];
                        r[2] = 0x00;
                    }
                    else
                        for (int i = 0; i < 4; i++)
                            r[2 + i] = octets[3 - i];
                    return r;
                case 0x49:
                    if (Firmware >= 629 && d[2] == 75 && d[3] == 225)
                    {
                        ForcedMask = d[4];
                        ForcedLevels = d[5];
                    }
                    return null;
                case 0x40:
                    if (d[2] == 96 && d[3] == 166)
                    {
                        ForcedMask = ForcedLevels = 0;
                        ProgramMode = false;
                    }
                    return null;
            }
            return null;
        }

        public void Dispose()
        {
            socket.Close();
        }
    }
}
