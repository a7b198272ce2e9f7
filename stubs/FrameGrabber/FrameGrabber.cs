// Stand-in for the frame-grabber device that 001_CyvaRex (ViewImageForm, serialPort1) talks to, which
// is not to be had. It opens a pseudo-terminal, links its slave as the port named on the command line
// (default /dev/ttyUSB0) and plays the device's side of the protocol that ViewImageForm speaks: ASCII
// commands with no line end, each ending at its keyword, after its length-prefixed text, or (GET
// PICTURE's number) at a short silence.
//   GET VID, GET PID          4 characters (the PID's 4th character '1': the device has picture memory)
//   GET CONFIG, GET DEFAULT   the Key=Value lines last stored by SET CONFIG / SET DEFAULT ("\r\n" each), then byte 26
//   SET CONFIG|DEFAULT <len> <text>   stores the lines (keys left out are the device's Auto)
//   GET TIME                  Format, Year, Month, Day, Hour, Minute, Second of its clock, then byte 26
//   SET TIME <len> <text>     sets its clock (Format=24, AM or PM, Hour given in that form)
//   GET COUNT                 the number of stored pictures, in ASCII digits
//   GET PICTURE <n>           stored picture n as a JPEG file, then silence; n = 0 takes a snapshot,
//                             stores it and sends it
// Every Interval seconds (Interval > 0 in its configuration) it captures a picture by itself, stores it
// and sends it unasked while a program has the port open. A picture is an image it draws with its
// clock's time in it, saved as JPEG at the configured Quality. Everything is kept in memory; at start
// the configuration is the factory defaults below.
// Usage: mono FrameGrabber.exe [/dev/ttyUSB<n>]
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using StandIns;
using static StandIns.Pty;

namespace FrameGrabber
{
    static class Program
    {
        const string Vid = "19AE";
        const string Pid = "0001";
        const int Width = 640, Height = 480;

        static readonly string[] Plain = { "GET VID", "GET PID", "GET CONFIG", "GET DEFAULT", "GET TIME", "GET COUNT" };
        static readonly string[] WithText = { "SET CONFIG ", "SET DEFAULT ", "SET TIME " };
        const string GetPicture = "GET PICTURE ";

        static string link;
        static int master;
        static bool attached;
        static List<KeyValuePair<string, string>> defaults = Lines("DisableLogging=No\r\nTimestamping=Yes\r\nInterval=0\r\nResize=No\r\nQuality=7\r\nUsbMode=Com\r\nEncryption=No\r\nBaudRate=115200\r\nEnableSerial=No\r\n");
        static List<KeyValuePair<string, string>> config = new List<KeyValuePair<string, string>>(defaults);
        static TimeSpan clockOffset = TimeSpan.Zero;
        static bool clock12 = false;
        static readonly List<byte[]> pictures = new List<byte[]>();
        static DateTime nextCapture = DateTime.MaxValue;

        static int Main(string[] args)
        {
            link = args.Length > 0 ? args[0] : "/dev/ttyUSB0";
            int s;
            string slave;
            try
            {
                master = Pty.Open(link, out s, out slave);
            }
            catch (IOException e)
            {
                Console.Error.WriteLine("FrameGrabber: " + e.Message);
                return 1;
            }
            // The slave is closed: the master then reports a hang-up while no program has the port open.
            close(s);

            // The link goes when the stand-in is stopped (kill or Ctrl-C).
            Thread stop = new Thread(() =>
            {
                Mono.Unix.UnixSignal.WaitAny(new[] { new Mono.Unix.UnixSignal(Mono.Unix.Native.Signum.SIGTERM), new Mono.Unix.UnixSignal(Mono.Unix.Native.Signum.SIGINT) });
                unlink(link);
                Environment.Exit(0);
            });
            stop.IsBackground = true;
            stop.Start();
            Console.WriteLine("FrameGrabber: " + link + " -> " + slave);
            Schedule();
            Run();
            return 0;
        }

        static void Run()
        {
            List<byte> input = new List<byte>();
            DateTime lastByte = DateTime.Now;
            byte[] buf = new byte[4096];
            PollFd[] fds = new PollFd[1];
            while (true)
            {
                fds[0].fd = master;
                fds[0].events = POLLIN;
                fds[0].revents = 0;
                poll(fds, 1, 50);
                // The master reports a hang-up while no program has the port open.
                attached = (fds[0].revents & POLLHUP) == 0;
                if (!attached)
                {
                    input.Clear();
                    Thread.Sleep(50);
                }
                else if ((fds[0].revents & POLLIN) != 0)
                {
                    int n = (int)read(master, buf, (IntPtr)buf.Length).ToInt64();
                    if (n > 0)
                    {
                        input.AddRange(buf.Take(n));
                        lastByte = DateTime.Now;
                    }
                }

                bool quiet = (DateTime.Now - lastByte).TotalMilliseconds > 100;
                while (input.Count > 0)
                {
                    int used = Command(Encoding.ASCII.GetString(input.ToArray()), quiet);
                    if (used == 0)
                        break;
                    input.RemoveRange(0, used);
                }
                // An unfinished command is dropped after a second of silence.
                if (input.Count > 0 && (DateTime.Now - lastByte).TotalSeconds > 1)
                {
                    Console.WriteLine("dropped: " + Encoding.ASCII.GetString(input.ToArray()));
                    input.Clear();
                }

                if (quiet && input.Count == 0 && DateTime.Now >= nextCapture)
                {
                    byte[] picture = Take("capture");
                    Console.WriteLine("captured picture " + pictures.Count + (attached ? ", sent" : ""));
                    if (attached)
                        Send(picture);
                    Schedule();
                }
            }
        }

        /// <summary>
        /// Answers the command at the start of text: returns the characters it used, 0 while more are
        /// to come, 1 to drop a character that starts no command.
        /// </summary>
        static int Command(string text, bool quiet)
        {
            foreach (string c in Plain)
                if (text.StartsWith(c, StringComparison.Ordinal))
                {
                    Answer(c);
                    return c.Length;
                }

            if (text.StartsWith(GetPicture, StringComparison.Ordinal))
            {
                int end = Digits(text, GetPicture.Length);
                if (end == text.Length && !quiet)
                    return 0;
                int n;
                if (end == GetPicture.Length || !Int32.TryParse(text.Substring(GetPicture.Length, end - GetPicture.Length), out n))
                    return 1;
                SendPicture(n);
                return end;
            }

            foreach (string c in WithText)
                if (text.StartsWith(c, StringComparison.Ordinal))
                {
                    int end = Digits(text, c.Length);
                    if (end == text.Length)
                        return 0;
                    int len;
                    if (end == c.Length || text[end] != ' ' || !Int32.TryParse(text.Substring(c.Length, end - c.Length), out len))
                        return 1;
                    if (text.Length < end + 1 + len)
                        return 0;
                    Store(c.Trim(), text.Substring(end + 1, len));
                    return end + 1 + len;
                }

            // A command still arriving waits for the rest.
            if (Plain.Concat(WithText).Concat(new[] { GetPicture }).Any(c => c.StartsWith(text, StringComparison.Ordinal)))
                return 0;
            return 1;
        }

        static int Digits(string text, int from)
        {
            while (from < text.Length && char.IsDigit(text[from]))
                from++;
            return from;
        }

        static void Answer(string command)
        {
            string reply;
            if (command == "GET VID")
                reply = Vid;
            else if (command == "GET PID")
                reply = Pid;
            else if (command == "GET CONFIG")
                reply = Text(config) + (char)26;
            else if (command == "GET DEFAULT")
                reply = Text(defaults) + (char)26;
            else if (command == "GET TIME")
            {
                DateTime c = Clock;
                string format = clock12 ? (c.Hour >= 12 ? "PM" : "AM") : "24";
                int hour = clock12 ? (c.Hour % 12 == 0 ? 12 : c.Hour % 12) : c.Hour;
                reply = "Format=" + format + "\r\nYear=" + c.Year + "\r\nMonth=" + c.Month + "\r\nDay=" + c.Day +
                    "\r\nHour=" + hour + "\r\nMinute=" + c.Minute + "\r\nSecond=" + c.Second + "\r\n" + (char)26;
            }
            else
                reply = pictures.Count.ToString();
            Console.WriteLine(command + " -> " + reply.TrimEnd((char)26).Replace("\r\n", "; "));
            Send(Encoding.ASCII.GetBytes(reply));
        }

        static void Store(string command, string text)
        {
            Console.WriteLine(command + " <- " + text.Replace("\r\n", "; "));
            if (command == "SET CONFIG")
            {
                config = Lines(text);
                Schedule();
            }
            else if (command == "SET DEFAULT")
                defaults = Lines(text);
            else
                SetClock(Lines(text));
        }

        static void SetClock(List<KeyValuePair<string, string>> time)
        {
            DateTime now = Clock;
            string format = Value(time, "Format", null);
            int hour = Number(time, "Hour", now.Hour);
            if (format == "AM" || format == "PM")
            {
                clock12 = true;
                hour = hour % 12 + (format == "PM" ? 12 : 0);
            }
            else if (format != null)
                clock12 = false;
            try
            {
                DateTime set = new DateTime(Number(time, "Year", now.Year), Number(time, "Month", now.Month), Number(time, "Day", now.Day),
                    hour, Number(time, "Minute", now.Minute), Number(time, "Second", now.Second));
                clockOffset = set - DateTime.Now;
            }
            catch (ArgumentOutOfRangeException)
            {
                Console.WriteLine("impossible time, clock left as it was");
            }
        }

        static void SendPicture(int n)
        {
            if (n == 0)
            {
                byte[] picture = Take("snapshot");
                Console.WriteLine("GET PICTURE 0 -> snapshot, picture " + pictures.Count + ", " + picture.Length + " bytes");
                Send(picture);
            }
            else if (n <= pictures.Count)
            {
                Console.WriteLine("GET PICTURE " + n + " -> " + pictures[n - 1].Length + " bytes");
                Send(pictures[n - 1]);
            }
            else
                Console.WriteLine("GET PICTURE " + n + " -> no such picture");
        }

        /// <summary>Draws a picture with the clock's time in it and stores it as JPEG.</summary>
        static byte[] Take(string how)
        {
            int number = pictures.Count + 1;
            DateTime c = Clock;
            string date = c.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
            string time = c.ToString(clock12 ? "hh:mm:ss tt" : "HH:mm:ss", CultureInfo.InvariantCulture);
            using (Bitmap bmp = new Bitmap(Width, Height))
            {
                using (Graphics g = Graphics.FromImage(bmp))
                using (LinearGradientBrush back = new LinearGradientBrush(new Rectangle(0, 0, Width, Height),
                    Color.FromArgb(10, 30, 70), Color.FromArgb(40 + number * 53 % 180, 90, 140), 30f))
                using (Font big = new Font(FontFamily.GenericSansSerif, 40, FontStyle.Bold))
                using (Font small = new Font(FontFamily.GenericSansSerif, 16))
                {
                    g.FillRectangle(back, 0, 0, Width, Height);
                    g.DrawRectangle(Pens.White, 20, 20, Width - 41, Height - 41);
                    g.DrawString(date, big, Brushes.White, 40, 130);
                    g.DrawString(time, big, Brushes.White, 40, 200);
                    g.DrawString("Picture " + number + " (" + how + ")", small, Brushes.Yellow, 40, 300);
                    g.DrawString("Frame grabber on " + link, small, Brushes.LightGray, 40, 40);
                }
                int quality = Math.Max(Math.Min(Number(config, "Quality", 7), 10), 1);
                EncoderParameters parameters = new EncoderParameters(1);
                parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)(quality * 10));
                ImageCodecInfo jpeg = ImageCodecInfo.GetImageEncoders().First(e => e.FormatID == ImageFormat.Jpeg.Guid);
                using (MemoryStream ms = new MemoryStream())
                {
                    bmp.Save(ms, jpeg, parameters);
                    pictures.Add(ms.ToArray());
                }
            }
            return pictures[pictures.Count - 1];
        }

        static void Schedule()
        {
            int interval = Number(config, "Interval", 0);
            nextCapture = interval > 0 ? DateTime.Now.AddSeconds(interval) : DateTime.MaxValue;
        }

        static DateTime Clock
        {
            get { return DateTime.Now + clockOffset; }
        }

        static List<KeyValuePair<string, string>> Lines(string text)
        {
            List<KeyValuePair<string, string>> result = new List<KeyValuePair<string, string>>();
            foreach (string line in text.Split('\n'))
            {
                int eq = line.IndexOf('=');
                if (eq > 0)
                    result.Add(new KeyValuePair<string, string>(line.Substring(0, eq).Trim(), line.Substring(eq + 1).Trim()));
            }
            return result;
        }

        static string Text(List<KeyValuePair<string, string>> lines)
        {
            return string.Concat(lines.Select(l => l.Key + "=" + l.Value + "\r\n"));
        }

        static string Value(List<KeyValuePair<string, string>> lines, string key, string otherwise)
        {
            foreach (KeyValuePair<string, string> l in lines)
                if (string.Equals(l.Key, key, StringComparison.OrdinalIgnoreCase))
                    return l.Value;
            return otherwise;
        }

        static int Number(List<KeyValuePair<string, string>> lines, string key, int otherwise)
        {
            int n;
            return Int32.TryParse(Value(lines, key, null), out n) ? n : otherwise;
        }

        /// <summary>Writes data to the program; gives up when it closes the port or stops reading for 5 s.</summary>
        static void Send(byte[] data)
        {
            int done = 0;
            DateTime progress = DateTime.Now;
            byte[] chunk = new byte[4096];
            PollFd[] fds = new PollFd[1];
            while (done < data.Length && (DateTime.Now - progress).TotalSeconds < 5)
            {
                fds[0].fd = master;
                fds[0].events = POLLOUT;
                fds[0].revents = 0;
                poll(fds, 1, 100);
                if ((fds[0].revents & POLLHUP) != 0)
                    return;
                if ((fds[0].revents & POLLOUT) == 0)
                    continue;
                int n = Math.Min(chunk.Length, data.Length - done);
                Array.Copy(data, done, chunk, 0, n);
                long written = write(master, chunk, (IntPtr)n).ToInt64();
                if (written > 0)
                {
                    done += (int)written;
                    progress = DateTime.Now;
                }
                else
                    Thread.Sleep(5);
            }
        }

        const short POLLIN = 1, POLLOUT = 4, POLLHUP = 0x10;

        [StructLayout(LayoutKind.Sequential)]
        struct PollFd
        {
            public int fd;
            public short events;
            public short revents;
        }

        [DllImport("libc", SetLastError = true)] static extern int poll([In, Out] PollFd[] fds, uint nfds, int timeout);
    }
}
