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

   ''' <summary>
   ''' Callers get control back before navigation finishes.
   ''' </summary>
   Public Async Sub Navigate(ByVal p_URI As String)
       ' Each call creates a browser environment whose user data folder is the temp folder.
       Dim webViewEnvironment = Await Microsoft.Web.WebView2.Core.CoreWebView2Environment.CreateAsync(Nothing, System.IO.Path.GetTempPath(), Nothing)
       Await m_Browser.EnsureCoreWebView2Async(webViewEnvironment)
       m_Browser.CoreWebView2.Navigate(p_URI)
   End Sub

End Class
