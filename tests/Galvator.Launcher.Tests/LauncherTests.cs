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
            public void Flush() => XSync(d, false);
            public void Dispose() => XCloseDisplay(d);
        }
    }
}
