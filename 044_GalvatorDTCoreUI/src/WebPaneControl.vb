Public Class WebPaneControl

   Public Sub New()
       Me.New(Nothing)
   End Sub

   Public Sub New(ByVal p_URI As String)

       ' This call is required by the designer.
       InitializeComponent()

       ' Add any initialization after the InitializeComponent() call.
       m_Browser = New Microsoft.Web.WebView2.WinForms.WebView2()
       m_Browser.Dock = DockStyle.Fill
       Me.Controls.Add(m_Browser)

       ' A missing or blank address skips navigation and leaves the browser empty.
       If Not String.IsNullOrWhiteSpace(p_URI) Then
           Me.Navigate(p_URI)
       End If

   End Sub

   Private m_Browser As Microsoft.Web.WebView2.WinForms.WebView2
   Private m_BrowserInit As System.Threading.Tasks.Task

   Private Async Function InitBrowserAsync() As System.Threading.Tasks.Task
       Dim webViewEnvironment = Await Microsoft.Web.WebView2.Core.CoreWebView2Environment.CreateAsync(Nothing, System.IO.Path.GetTempPath(), Nothing)
       Await m_Browser.EnsureCoreWebView2Async(webViewEnvironment)
   End Function

   ''' <summary>
   ''' Callers get control back before navigation finishes.
   ''' </summary>
   Public Async Sub Navigate(ByVal p_URI As String)
       ' The first call creates a browser environment whose user data folder is the temp folder.
       If m_BrowserInit Is Nothing Then
           m_BrowserInit = InitBrowserAsync()
       End If
       Await m_BrowserInit
       m_Browser.CoreWebView2.Navigate(p_URI)
   End Sub

End Class
