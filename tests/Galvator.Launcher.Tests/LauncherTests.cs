using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Galvator.DT.Core;
using Xunit;

namespace Galvator.Launcher.Tests
{
    /// <summary>Runs the launcher's own code under Xvfb; the Excel windows it looks for are plain X windows made here.</summary>
    public class LauncherTests
    {
        [Fact]
        public void AfterUpgrade_AnsweredNo_EndsWithoutPreparingExcel()
        {
            string vbaKey = RegistryUtil.RootKey(RegistryBranch.LocalMachine) + @"Software\Microsoft\VBA\Security";
            Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\VBA\Security", true)?.DeleteValue("LoadControlsInForms", false);
            bool asked = false;
            var answer = new Timer { Interval = 200 };
            answer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms)
                {
                    var no = f.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "No");
                    if (no == null) continue;
                    asked = true;
                    answer.Stop();
                    no.PerformClick();
                    return;
                }
            };
            answer.Start();

            MainModule.LuncherMain(new[] { "/AFTERUPGRADE" });

            Assert.True(asked);
            Assert.Equal(-12345, RegistryUtil.ReadValue(vbaKey, "LoadControlsInForms", -12345));
        }

        [Fact]
        public void AfterUpgrade_AnsweredYes_EndsWithItsMessageWhenNoProgramOpensExcelFiles()
        {
            string log = System.IO.Path.Combine(System.IO.Path.GetTempPath(), MainModule.LOG_FILE_NAME);
            System.IO.File.Delete(log);
            // A launcher run of its own (its end exits the application's message loops, and its registry is read there):
            // in a domain of its own.
            var run = AppDomain.CreateDomain("launcher", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                run.DoCallBack(LauncherAnsweredYes);
                Assert.True((bool)run.GetData("asked"));
                Assert.Equal(MainModule.PROGRAM_NAME, (string)run.GetData("shownBy"));
                // Excel was to be started: the VBA dialog is suppressed first; then no program opens Excel's files
                // here, so there is no Excel path and the launcher ends with "Microsoft Excel could not be started."
                Assert.Equal(4, (int)run.GetData("LoadControlsInForms"));
            }
            finally
            {
                AppDomain.Unload(run);
            }
            string text = System.IO.File.ReadAllText(log);
            Assert.Contains("LaunchExcel", text);
            Assert.DoesNotContain("Excel Path", text);
            Assert.Contains("KillLauncher", text);
        }

        private static void LauncherAnsweredYes()
        {
            string vbaKey = RegistryUtil.RootKey(RegistryBranch.LocalMachine) + @"Software\Microsoft\VBA\Security";
            Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\VBA\Security", true)?.DeleteValue("LoadControlsInForms", false);
            bool asked = false;
            // The launcher's last word is a system-modal message box (an X window captioned with the product); the user
            // clicks it once it comes, after the question (a window of the same caption) has been answered.
            string shownBy = null;
            var user = new System.Threading.Thread(() => { using (var x = new XWindows()) shownBy = x.ClickNewWindowNamed(MainModule.PROGRAM_NAME, 60000); });
            var answer = new Timer { Interval = 200 };
            answer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms)
                {
                    var yes = f.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Yes");
                    if (yes == null) continue;
                    asked = true;
                    answer.Stop();
                    user.Start();
                    yes.PerformClick();
                    return;
                }
            };
            answer.Start();

            MainModule.LuncherMain(new[] { "/AFTERUPGRADE" });

            if (asked) user.Join();
            answer.Dispose();
            AppDomain.CurrentDomain.SetData("asked", asked);
            AppDomain.CurrentDomain.SetData("shownBy", shownBy);
            AppDomain.CurrentDomain.SetData("LoadControlsInForms", RegistryUtil.ReadValue(vbaKey, "LoadControlsInForms", -12345));
        }

        [Fact]
        public void ProgressWindowClosedByTheUser_TheLaunchStillEnds()
        {
            var context = new LauncherContext(MainModule.PRODUCT_IDENTIFIER, "8.0.0.0", new DebugLog(MainModule.LOG_FILE_NAME, LogEnabledState.Enabled));
            var controller = ProgressFormController.Initialize(context);
            controller.ShowProgressWindow(0);
            Application.OpenForms.OfType<ProgressForm>().Single().Close();

            controller.KillLauncher();
        }

        [Fact]
        public void ExcelWindows_AreThoseOfClassXLMAINWithACaption_AndTheAddinIsFoundUnderXLDESK()
        {
            using (var x = new XWindows())
            {
                int[] found = null;
                int before = LaunchExcelAddIn.GetListOfTopListExcelHwnds(ref found);
                var excel = x.Create(x.Root, "XLMAIN", "Book1 - Excel");
                x.Create(x.Root, "XLMAIN", null);
                var desk = x.Create(excel, "XLDESK", null);
                x.Create(desk, "EXCEL7", "StatTools.xlam");
                x.Flush();

                Assert.Equal(before + 1, LaunchExcelAddIn.GetListOfTopListExcelHwnds(ref found));
                Assert.Contains((int)excel, found);
                Assert.True(LaunchExcelAddIn.ExcelWindowExists("StatTools.xlam", out int hwnd));
                Assert.Equal((int)desk, hwnd);
                Assert.False(LaunchExcelAddIn.ExcelWindowExists("StatTools  -", out hwnd));
            }
        }

        /// <summary>Makes X windows with a class and caption, as Excel's windows would be on this display.</summary>
        sealed class XWindows : IDisposable
        {
            [StructLayout(LayoutKind.Sequential)] struct ClassHint { public string Name, Class; }
            [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(IntPtr name);
            [DllImport("libX11.so.6")] static extern ulong XDefaultRootWindow(IntPtr d);
            [DllImport("libX11.so.6")] static extern ulong XCreateSimpleWindow(IntPtr d, ulong parent, int x, int y, uint w, uint h, uint b, ulong border, ulong bg);
            [DllImport("libX11.so.6")] static extern int XStoreName(IntPtr d, ulong w, string name);
            [DllImport("libX11.so.6")] static extern int XSetClassHint(IntPtr d, ulong w, ref ClassHint hint);
            [DllImport("libX11.so.6")] static extern int XMapWindow(IntPtr d, ulong w);
            [DllImport("libX11.so.6")] static extern int XSync(IntPtr d, bool discard);
            [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr d);
            readonly IntPtr d = XOpenDisplay(IntPtr.Zero);
            public ulong Root => XDefaultRootWindow(d);
            public ulong Create(ulong parent, string cls, string caption)
            {
                ulong w = XCreateSimpleWindow(d, parent, 0, 0, 200, 100, 0, 0, 0);
                var hint = new ClassHint { Name = cls, Class = cls };
                XSetClassHint(d, w, ref hint);
                if (caption != null) XStoreName(d, w, caption);
                XMapWindow(d, w);
                return w;
            }
            [DllImport("libX11.so.6")] static extern int XQueryTree(IntPtr d, ulong w, out ulong root, out ulong parent, out IntPtr children, out uint n);
            [DllImport("libX11.so.6")] static extern int XFetchName(IntPtr d, ulong w, out IntPtr name);
            [DllImport("libX11.so.6")] static extern int XFree(IntPtr p);
            [DllImport("libX11.so.6")] static extern int XSendEvent(IntPtr d, ulong w, bool propagate, long mask, byte[] e);
            ulong[] TopLevel()
            {
                XQueryTree(d, Root, out _, out _, out IntPtr children, out uint n);
                var windows = new ulong[n];
                for (int i = 0; i < n; i++) windows[i] = (ulong)Marshal.ReadInt64(children, i * 8);
                if (children != IntPtr.Zero) XFree(children);
                return windows;
            }
            /// <summary>Waits for a new top-level window with the name and clicks it (as a user does); the name, or null when none came.</summary>
            public string ClickNewWindowNamed(string name, int timeoutMs)
            {
                var before = TopLevel();
                for (var end = DateTime.Now.AddMilliseconds(timeoutMs); DateTime.Now < end; System.Threading.Thread.Sleep(200))
                {
                    foreach (ulong w in TopLevel().Except(before))
                    {
                        if (XFetchName(d, w, out IntPtr p) == 0 || p == IntPtr.Zero) continue;
                        string title = Marshal.PtrToStringAnsi(p);
                        XFree(p);
                        if (title != name) continue;
                        var press = new byte[192];
                        BitConverter.GetBytes(4).CopyTo(press, 0);    // ButtonPress
                        BitConverter.GetBytes(w).CopyTo(press, 32);   // its window
                        XSendEvent(d, w, false, 1 << 2, press);       // ButtonPressMask
                        Flush();
                        return title;
                    }
                }
                return null;
            }
            public void Flush() => XSync(d, false);
            public void Dispose() => XCloseDisplay(d);
        }
    }
}
