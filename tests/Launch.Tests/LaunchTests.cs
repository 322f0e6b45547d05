/*
 * Starts the built Launch.exe under Mono and checks its behaviour from outside. A config file
 * makes it start another program with arguments from both the file and its own command line, while
 * /? and a missing config each show a message box. CloseWindow finds that box among the top-level
 * windows of the X display through libX11 and sends it the window manager's delete message until
 * the process exits. The test then reads the exit code.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using Xunit;

namespace Launch.Tests
{
    // Runs the built Launch.exe under Mono; its message boxes need an X display (xvfb-run -a dotnet test).
    public class LaunchTests
    {
        static Process Start(string workDir, params string[] args)
        {
            var exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Launch.exe");
            // Every argument is wrapped in quotes so that 'from args.txt' reaches the program as
            // one argument despite its space.
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", Array.ConvertAll(args, a => "\"" + a + "\"")))
            { UseShellExecute = false, WorkingDirectory = workDir };
            return Process.Start(info);
        }

        static string NewDir()
        {
            var dir = Path.Combine(Path.GetTempPath(), "launch_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void ConfigStartsProgramWithItsAndOwnArguments()
        {
            var dir = NewDir();
            // The config holds this directory, /usr/bin/touch and one argument, in that order.
            // touch creating both files shows that the argument from the config and the one from
            // Launch.exe's own command line were both passed.
            File.WriteAllLines(Path.Combine(dir, "touch.cfg"), new[] { dir, "/usr/bin/touch", "fromcfg.txt" });
            using (var p = Start(dir, "touch.cfg", "from args.txt"))
            {
                Assert.True(p.WaitForExit(30000));
                Assert.Equal(0, p.ExitCode);
            }
            // The started program can still be running after Launch.exe exits, so the test polls
            // for up to 30 seconds for the file from the command-line argument.
            for (var i = 0; i < 300 && !File.Exists(Path.Combine(dir, "from args.txt")); i++) Thread.Sleep(100);
            Assert.True(File.Exists(Path.Combine(dir, "fromcfg.txt")));
            Assert.True(File.Exists(Path.Combine(dir, "from args.txt")));
        }

        [Fact]
        public void HelpShowsUsageAndExits0()
        {
            using (var p = Start(NewDir(), "/?"))
            {
                CloseWindow("Usage", p);
                Assert.Equal(0, p.ExitCode);
            }
        }

        [Fact]
        public void MissingConfigShowsErrorAndExits1()
        {
            using (var p = Start(NewDir(), "missing.cfg"))
            {
                CloseWindow("Unable to start application", p);
                Assert.Equal(1, p.ExitCode);
            }
        }

        // Waits for the top-level window of that title, closes it as a window manager does, and waits for the exit.
        static void CloseWindow(string title, Process p)
        {
            // Xlib's default handler ends this process on an error, such as BadWindow for a window of another
            // process (on the shared display) or of the closing box that went away after XQueryTree listed it.
            XSetErrorHandler(IgnoreXErrors);
            var display = XOpenDisplay(null);
            // Opening the display is retried 20 times, 250 ms apart, in case the X server is not
            // ready yet.
            for (var i = 0; i < 20 && display == IntPtr.Zero; i++) { Thread.Sleep(250); display = XOpenDisplay(null); }
            Assert.NotEqual(IntPtr.Zero, display);
            try
            {
                var window = IntPtr.Zero;
                // Polls every 100 ms for up to 30 seconds, or until the process exits. It lists
                // only the direct children of the root window and matches the exact title from
                // XFetchName.
                for (var i = 0; i < 300 && window == IntPtr.Zero && !p.HasExited; i++)
                {
                    Thread.Sleep(100);
                    XQueryTree(display, XDefaultRootWindow(display), out _, out _, out var children, out var n);
                    for (var c = 0; c < n && window == IntPtr.Zero; c++)
                    {
                        // children is a native array of n window ids, read one pointer-size entry
                        // at a time.
                        var w = Marshal.ReadIntPtr(children, c * IntPtr.Size);
                        if (XFetchName(display, w, out var name) != 0 && name != IntPtr.Zero)
                        {
                            if (Marshal.PtrToStringAnsi(name) == title) window = w;
                            XFree(name);
                        }
                    }
                    if (children != IntPtr.Zero) XFree(children);
                }
                Assert.NotEqual(IntPtr.Zero, window);
                // Type 33 is the X ClientMessage event. Format 32 makes l0 a 32-bit slot holding
                // the WM_DELETE_WINDOW atom, which is how a window manager asks a window to close.
                var ev = new XClientMessageEvent { type = 33, window = window, format = 32,
                    message_type = XInternAtom(display, "WM_PROTOCOLS", false), l0 = XInternAtom(display, "WM_DELETE_WINDOW", false) };
                // a close sent before the box is ready to take it is lost: send it again until the program ends
                for (var i = 0; i < 30 && !p.HasExited; i++)
                {
                    XSendEvent(display, window, false, IntPtr.Zero, ref ev);
                    XFlush(display);
                    p.WaitForExit(1000);
                }
                Assert.True(p.WaitForExit(30000));
            }
            finally
            {
                // Killing here keeps a box that never closed from leaving its process behind, and
                // the display is closed on every path.
                if (!p.HasExited) p.Kill();
                XCloseDisplay(display);
            }
        }

        /// <summary>
        /// Size 192 matches Xlib's XEvent union on 64-bit, so XSendEvent can read a full event from
        /// this shorter struct.
        /// </summary>
        [StructLayout(LayoutKind.Sequential, Size = 192)]
        struct XClientMessageEvent
        {
            public int type; public IntPtr serial; public int send_event; public IntPtr display; public IntPtr window;
            public IntPtr message_type; public int format; public IntPtr l0, l1, l2, l3, l4;
        }

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int XErrorHandler(IntPtr display, IntPtr errorEvent);
        /// <summary>
        /// The delegate is held in a static field so the garbage collector cannot collect it while
        /// Xlib still holds its function pointer; returning 0 ignores each error.
        /// </summary>
        static readonly XErrorHandler IgnoreXErrors = (display, errorEvent) => 0;

        [DllImport("libX11.so.6")] static extern IntPtr XSetErrorHandler(XErrorHandler handler);
        [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(string name);
        [DllImport("libX11.so.6")] static extern IntPtr XDefaultRootWindow(IntPtr display);
        [DllImport("libX11.so.6")] static extern int XQueryTree(IntPtr display, IntPtr w, out IntPtr root, out IntPtr parent, out IntPtr children, out int n);
        [DllImport("libX11.so.6")] static extern int XFetchName(IntPtr display, IntPtr w, out IntPtr name);
        [DllImport("libX11.so.6")] static extern IntPtr XInternAtom(IntPtr display, string name, bool onlyIfExists);
        [DllImport("libX11.so.6")] static extern int XSendEvent(IntPtr display, IntPtr w, bool propagate, IntPtr mask, ref XClientMessageEvent ev);
        [DllImport("libX11.so.6")] static extern int XFlush(IntPtr display);
        [DllImport("libX11.so.6")] static extern int XFree(IntPtr data);
        [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr display);
    }
}
