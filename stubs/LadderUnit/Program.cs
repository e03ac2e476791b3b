// Starts stand-in ladder units from the command line, for example "5 7:6.20 120:6.29:0x5A":
// the device ID, then optionally the firmware version (6.29 when left out) and the input bits.
using System;
using System.Globalization;
using System.Threading;

namespace LadderUnitStub
{
    static class Program
    {
        static void Main(string[] args)
        {
            foreach (string arg in args)
            {
                string[] parts = arg.Split(':');
                string[] version = (parts.Length > 1 ? parts[1] : "6.29").Split('.');
                byte inputs = 0;
                if (parts.Length > 2)
                    inputs = parts[2].StartsWith("0x") ? byte.Parse(parts[2].Substring(2), NumberStyles.HexNumber) : byte.Parse(parts[2]);
                new LadderUnit(int.Parse(parts[0]), int.Parse(version[0]) * 100 + int.Parse(version[1]), inputs);
                Console.WriteLine("Ladder unit " + parts[0] + " on 127.0.0." + parts[0] + ":44818, firmware " + version[0] + "." + version[1]);
            }
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
