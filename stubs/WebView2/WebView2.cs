// Stand-in for Microsoft.Web.WebView2: the browser control fetches the page and shows its text (no engine here).
using System;
using System.IO;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace Microsoft.Web.WebView2.Core
{
    /// <summary>The browser environment: where the user data lives.</summary>
    public class CoreWebView2Environment
    {
        CoreWebView2Environment(string userDataFolder) { UserDataFolder = userDataFolder; }
        public string UserDataFolder { get; }

        public static Task<CoreWebView2Environment> CreateAsync(string browserExecutableFolder = null, string userDataFolder = null, object options = null)
        {
            var folder = userDataFolder ?? Path.GetTempPath();
            Directory.CreateDirectory(folder);
            return Task.FromResult(new CoreWebView2Environment(folder));
        }
    }

    /// <summary>The page side of the control: navigation loads the address and hands its text to the view.</summary>
    public class CoreWebView2
    {
        static readonly HttpClient Client = new HttpClient();
        readonly Action<string> show;
        internal CoreWebView2(Action<string> show) { this.show = show; }
        public string Source { get; private set; }
        public event EventHandler NavigationCompleted;

        public async void Navigate(string uri)
        {
            Source = uri;
            string text;
            try
            {
                var html = uri.StartsWith("file:", StringComparison.OrdinalIgnoreCase) ? File.ReadAllText(new Uri(uri).LocalPath) : await Client.GetStringAsync(uri);
                text = PageText(html);
            }
            catch (Exception e) { text = uri + Environment.NewLine + e.Message; }
            show(text);
            NavigationCompleted?.Invoke(this, EventArgs.Empty);
        }

        // Scripts and styles are dropped, block ends become line breaks, the other tags go and entities are decoded.
        static string PageText(string html)
        {
            var s = Regex.Replace(html, @"<(script|style)[^>]*>.*?</\1>", "", RegexOptions.Singleline | RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"<(br|/p|/div|/h\d|/li|/tr)[^>]*>", "\r\n", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, "<[^>]+>", "");
            return System.Net.WebUtility.HtmlDecode(Regex.Replace(s, @"[ \t]+", " ")).Trim();
        }
    }
}

namespace Microsoft.Web.WebView2.WinForms
{
    using Microsoft.Web.WebView2.Core;

    /// <summary>The browser control: a read-only text view of the current page.</summary>
    public class WebView2 : Control
    {
        readonly TextBox view = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Dock = DockStyle.Fill };
        public WebView2() { Controls.Add(view); }
        public CoreWebView2 CoreWebView2 { get; private set; }

        public Task EnsureCoreWebView2Async(CoreWebView2Environment environment = null)
        {
            if (CoreWebView2 == null)
                CoreWebView2 = new CoreWebView2(text => { if (IsHandleCreated) BeginInvoke((Action)(() => view.Text = text)); else view.Text = text; });
            return Task.CompletedTask;
        }
    }
}
