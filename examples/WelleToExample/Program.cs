using System;
using System.Drawing;
using System.Windows.Forms;
using Galvator.DecisionTools.RiskCustomRuntime;
using Galvator.DecisionTools.WelleTo;
using Galvator.DecisionTools.WelleTo.WinForms;
using Microsoft.Win32;

/// <summary>A third-party application: one tab to enter a distribution, one to fit data.</summary>
static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        // An installation names the folder holding the runtime; here it is the folder of this program.
        Registry.SetValue(@"HKEY_LOCAL_MACHINE\Software\" + (Environment.Is64BitProcess ? @"Wow6432Node\" : "") + "Galvator",
            "System Directory", AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\'));
        Library.LibraryInitialize();
        try
        {
            var form = new Form { Text = "Distribution entry and fitting", Size = new Size(900, 600) };
            var tabs = new TabControl { Dock = DockStyle.Fill };
            form.Controls.Add(tabs);

            var panel = new PalDistPanelControl { Dock = DockStyle.Fill, ShowFormulaBar = true };
            panel.Text = "=RiskTriang(10,20,40)";
            panel.TextChanged += (s, e) => form.Text = "Distribution: " + panel.Text;
            tabs.TabPages.Add(new TabPage("Distribution") { Controls = { panel } });

            var random = new Random(7);
            double[] data = new double[60];
            for (int i = 0; i < data.Length; i++) data[i] = 50 + 8 * Math.Sqrt(-2 * Math.Log(1 - random.NextDouble())) * Math.Cos(2 * Math.PI * random.NextDouble());
            var fit = new PalDistFitControl { Dock = DockStyle.Fill };
            fit.FitDefinition = new PalDistFitControlFitDefinition("Sales", RiskFitDataType.ContinuousSamples, data, false);
            tabs.TabPages.Add(new TabPage("Fit") { Controls = { fit } });
            fit.PerformFit();

            Console.WriteLine("Entered: " + panel.Text);
            Console.WriteLine("Best fit: " + fit.DistributionFunction);
            if (args.Length == 0)
            {
                Application.Run(form);
                return 0;
            }
            form.Show();
            foreach (TabPage page in tabs.TabPages)
            {
                tabs.SelectedTab = page;
                for (int i = 0; i < 20; i++) { Application.DoEvents(); System.Threading.Thread.Sleep(25); }
                using (var bitmap = new Bitmap(form.Width, form.Height))
                {
                    using (var g = Graphics.FromImage(bitmap)) g.CopyFromScreen(form.Location, Point.Empty, form.Size);
                    string file = System.IO.Path.ChangeExtension(args[0], null) + "-" + page.Text + ".png";
                    bitmap.Save(file);
                    Console.WriteLine("Saved " + file);
                }
            }
            form.Close();
            return 0;
        }
        finally
        {
            Library.LibraryDispose();
        }
    }
}
