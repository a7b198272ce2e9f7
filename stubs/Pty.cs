// Part of the serial device stand-ins (stubs/FrameGrabber, stubs/IOCard): a pseudo-terminal whose
// slave side, in raw mode, is linked as the /dev/ttyUSB<n> that the program opens; the stand-in
// reads and writes its master side without blocking.
using System;
using System.IO;
using System.Runtime.InteropServices;

namespace StandIns
{
    static class Pty
    {
        /// <summary>
        /// Opens a pty with a raw line, replaces link by a link to its slave and returns the master.
        /// slave is the slave side, still open: the caller keeps or closes it.
        /// </summary>
        public static int Open(string link, out int slave, out string slaveName)
        {
            int master = posix_openpt(O_RDWR | O_NOCTTY);
            if (master < 0 || grantpt(master) != 0 || unlockpt(master) != 0)
                throw new IOException("no pseudo-terminal (errno " + Marshal.GetLastWin32Error() + ")");
            fcntl(master, F_SETFL, O_RDWR | O_NONBLOCK);
            slaveName = Marshal.PtrToStringAnsi(ptsname(master));

            // A raw line: data passes unchanged and nothing is echoed back.
            slave = open(slaveName, O_RDWR | O_NOCTTY);
            byte[] termios = new byte[256];
            tcgetattr(slave, termios);
            cfmakeraw(termios);
            tcsetattr(slave, 0, termios);

            unlink(link);
            if (symlink(slaveName, link) != 0)
                throw new IOException("cannot link " + link + " (errno " + Marshal.GetLastWin32Error() + ")");
            return master;
        }

        const int O_RDWR = 2, O_NOCTTY = 0x100, O_NONBLOCK = 0x800, F_SETFL = 4;

        [DllImport("libc", SetLastError = true)] static extern int posix_openpt(int flags);
        [DllImport("libc", SetLastError = true)] static extern int grantpt(int fd);
        [DllImport("libc", SetLastError = true)] static extern int unlockpt(int fd);
        [DllImport("libc")] static extern IntPtr ptsname(int fd);
        [DllImport("libc", SetLastError = true)] static extern int fcntl(int fd, int cmd, int arg);
        [DllImport("libc", SetLastError = true)] static extern int open(string path, int flags);
        [DllImport("libc")] static extern int tcgetattr(int fd, byte[] termios);
        [DllImport("libc")] static extern void cfmakeraw(byte[] termios);
        [DllImport("libc")] static extern int tcsetattr(int fd, int when, byte[] termios);
        [DllImport("libc", SetLastError = true)] static extern int symlink(string target, string linkpath);
        [DllImport("libc")] public static extern int close(int fd);
        [DllImport("libc")] public static extern int unlink(string path);
        [DllImport("libc", SetLastError = true)] public static extern IntPtr read(int fd, byte[] buf, IntPtr count);
        [DllImport("libc", SetLastError = true)] public static extern IntPtr write(int fd, byte[] buf, IntPtr count);
    }
}
