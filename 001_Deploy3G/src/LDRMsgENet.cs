/*
 * Defines a packed 16-byte message layout: a two-byte signature, a two-byte length, a four-byte
 * session ID and eight data bytes.
 */
using System;
using System.Runtime.InteropServices;
using System.Net.Sockets;
using System.Windows.Forms;



namespace Deploy3G
{
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    public struct LDRMsgENet
    {
        public ushort LdrMsgSign;   //2 Byte
        public ushort Len;          //2 Byte
        public uint SessionID;      //4 Byte

        /// <summary>
        /// SizeConst marshals this array as eight inline bytes, which keeps the struct at 16 bytes.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray,SizeConst=8)]
        public byte[] LdrData;      //8 Byte
    }
}
