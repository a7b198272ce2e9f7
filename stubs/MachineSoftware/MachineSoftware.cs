// Stand-in for the machine software that 001's MachineCommSendData talks to: a TCP server on
// localhost at the port named by the first argument. Each connection carries one code (ASCII,
// ended by the client closing its sending side or by a short silence); the server answers with
// the state the code puts the machine in and closes. The codes, as timerRemoteCommand_Tick sends
// them: "00" poll (the state stays), "10" start, "101" release, "20" stop. The machine starts
// IDLE; an unknown code leaves the state alone and is answered UNKNOWN.
// Run: mono MachineSoftware.exe 9100
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace MachineSoftwareStandIn
{
    static class Program
    {
        static string state = "IDLE";

        static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: MachineSoftware.exe <port>");
                return 2;
            }
            TcpListener listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
            listener.Start();
            Console.WriteLine("machine software on localhost:" + args[0]);
            while (true)
            {
                using (TcpClient client = listener.AcceptTcpClient())
                {
                    try
                    {
                        NetworkStream stream = client.GetStream();
                        string code = ReadCode(client, stream);
                        string answer = Execute(code);
                        Console.WriteLine(code + " -> " + answer);
                        byte[] data = Encoding.ASCII.GetBytes(answer);
                        stream.Write(data, 0, data.Length);
                    }
                    catch (IOException exc)
                    {
                        Console.WriteLine("connection lost: " + exc.Message);
                    }
                }
            }
        }

        static string ReadCode(TcpClient client, NetworkStream stream)
        {
            StringBuilder code = new StringBuilder();
            byte[] buffer = new byte[256];
            client.ReceiveTimeout = 2000;
            while (true)
            {
                int n;
                try
                {
                    n = stream.Read(buffer, 0, buffer.Length);
                }
                catch (IOException)
                {
                    // Silence after some bytes ends the code; silence before any is a lost client.
                    if (code.Length > 0) break;
                    throw;
                }
                if (n == 0) break;
                code.Append(Encoding.ASCII.GetString(buffer, 0, n));
                client.ReceiveTimeout = 200;
            }
            return code.ToString().Trim();
        }

        static string Execute(string code)
        {
            switch (code)
            {
                case "00": return state;
                case "10": return state = "RUNNING";
                case "101": return state = "RELEASED";
                case "20": return state = "STOPPED";
                default: return "UNKNOWN";
            }
        }
    }
}
