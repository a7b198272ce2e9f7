// Stand-in for 001's IO card (the card behind ViewImageForm's `mb`): a Modbus RTU slave, unit 1,
// on a pseudo-terminal linked as the /dev/ttyUSB<n> named by the first argument. It has 8 coils
// (the outputs) and 8 discrete inputs, the inputs wired back from the coils as by a loop-back
// plug. It answers function 1 (read coils), 2 (read discrete inputs), 5 (write single coil) and
// 15 (write multiple coils) with real CRC16, and exception replies for anything else. A frame ends
// at a short silence on the line, as RTU frames do.
// Run: mono IOCard.exe /dev/ttyUSB1
using System;
using System.IO;
using System.Threading;
using StandIns;
using static StandIns.Pty;

namespace IOCardStandIn
{
    static class Program
    {
        const byte Unit = 1;
        const int Points = 8;
        const int SilenceMs = 10;

        static byte coils;

        static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: IOCard.exe /dev/ttyUSB<n>");
                return 2;
            }
            // The slave side stays open here: the master never sees a hang-up while the program
            // closes and reopens the port.
            int slave;
            string slaveName;
            int master = Pty.Open(args[0], out slave, out slaveName);
            Console.WriteLine("IO card (Modbus RTU unit " + Unit + ") on " + args[0] + " -> " + slaveName);

            byte[] frame = new byte[256];
            byte[] chunk = new byte[256];
            int length = 0;
            int quiet = 0;
            while (true)
            {
                long n = (long)read(master, chunk, (IntPtr)chunk.Length);
                if (n > 0)
                {
                    for (int i = 0; i < n && length < frame.Length; i++)
                        frame[length++] = chunk[i];
                    quiet = 0;
                    continue;
                }
                Thread.Sleep(1);
                if (length > 0 && ++quiet >= SilenceMs)
                {
                    byte[] answer = Answer(frame, length);
                    if (answer != null)
                        write(master, answer, (IntPtr)answer.Length);
                    length = 0;
                }
            }
        }

        // The reply to one request frame, or null when none is due (bad CRC, other unit, broadcast).
        static byte[] Answer(byte[] f, int n)
        {
            if (n < 4 || Crc16(f, n - 2) != (f[n - 2] | f[n - 1] << 8))
            {
                Console.WriteLine("dropped " + n + " bytes (CRC)");
                return null;
            }
            if (f[0] != Unit)
                return null;
            byte function = f[1];
            int start = n >= 6 ? f[2] << 8 | f[3] : 0;
            int count = n >= 6 ? f[4] << 8 | f[5] : 0;
            byte[] reply;
            switch (function)
            {
                case 1:
                case 2:
                    if (n != 8) return Exception(function, 3);
                    if (count < 1 || start + count > Points) return Exception(function, 2);
                    // Inputs follow the coils through the loop-back plug.
                    reply = new byte[] { Unit, function, 1, (byte)((coils >> start) & ((1 << count) - 1)) };
                    break;
                case 5:
                    if (n != 8) return Exception(function, 3);
                    if (start >= Points) return Exception(function, 2);
                    if (count != 0xFF00 && count != 0) return Exception(function, 3);
                    coils = (byte)(count == 0xFF00 ? coils | 1 << start : coils & ~(1 << start));
                    reply = new byte[] { Unit, function, f[2], f[3], f[4], f[5] };
                    break;
                case 15:
                    if (n < 9 || n != 9 + f[6] || f[6] != (count + 7) / 8) return Exception(function, 3);
                    if (count < 1 || start + count > Points) return Exception(function, 2);
                    int bits = f[7] | (f[6] > 1 ? f[8] << 8 : 0);
                    for (int i = 0; i < count; i++)
                        coils = (byte)((bits >> i & 1) != 0 ? coils | 1 << (start + i) : coils & ~(1 << (start + i)));
                    reply = new byte[] { Unit, function, f[2], f[3], f[4], f[5] };
                    break;
                default:
                    return Exception(function, 1);
            }
            Console.WriteLine("function " + function + ": coils = inputs = " + coils);
            return WithCrc(reply);
        }

        static byte[] Exception(byte function, byte code)
        {
            Console.WriteLine("function " + function + ": exception " + code);
            return WithCrc(new byte[] { Unit, (byte)(function | 0x80), code });
        }

        static byte[] WithCrc(byte[] pdu)
        {
            byte[] frame = new byte[pdu.Length + 2];
            Array.Copy(pdu, frame, pdu.Length);
            int crc = Crc16(pdu, pdu.Length);
            frame[pdu.Length] = (byte)crc;
            frame[pdu.Length + 1] = (byte)(crc >> 8);
            return frame;
        }

        // CRC-16/MODBUS: init 0xFFFF, reflected polynomial 0xA001, low byte sent first.
        static int Crc16(byte[] data, int length)
        {
            int crc = 0xFFFF;
            for (int i = 0; i < length; i++)
            {
                crc ^= data[i];
                for (int b = 0; b < 8; b++)
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1;
            }
            return crc;
        }
    }
}
