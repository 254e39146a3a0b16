// Stand-in for the Windows Forms WebBrowser control as 010_QDVWebInstaller uses it. Mono's control renders
// nothing here, so this class, in the installer's own namespace (found ahead of System.Windows.Forms), fetches
// the page over HTTP and exposes what the installer reads: the title, the body text, the raw document.
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;

namespace QDV_Web_Installer
{
    public class WebBrowser : IDisposable
    {
        HttpWebRequest request;
        byte[] content = new byte[0];

        public event WebBrowserDocumentCompletedEventHandler DocumentCompleted;
        public bool IsBusy { get; private set; }
        public WebBrowserReadyState ReadyState { get; private set; } = WebBrowserReadyState.Uninitialized;
        public Uri Url { get; private set; }
        public HtmlDocument Document { get; private set; }
        public Stream DocumentStream => new MemoryStream(content, false);

        // Loads the page in the background; DocumentCompleted is raised on the caller's (UI) thread, as the control does.
        public void Navigate(string urlString)
        {
            Stop();
            var url = new Uri(urlString);
            var req = (HttpWebRequest)WebRequest.Create(url);
            var ui = SynchronizationContext.Current ?? new SynchronizationContext();
            request = req;
            IsBusy = true;
            ReadyState = WebBrowserReadyState.Loading;
            ThreadPool.QueueUserWorkItem(_ =>
            {
                byte[] page;
                try { page = Read(req.GetResponse()); }
                catch (WebException ex) when (ex.Response != null) { page = Read(ex.Response); }
                catch (Exception ex) { page = Encoding.UTF8.GetBytes("<html><head><title>" + WebUtility.HtmlEncode(ex.Message) + "</title></head><body></body></html>"); }
                ui.Post(__ => Completed(req, url, page), null);
            });
        }

        static byte[] Read(WebResponse response)
        {
            using (response)
            using (var s = response.GetResponseStream())
            using (var m = new MemoryStream())
            {
                s.CopyTo(m);
                return m.ToArray();
            }
        }

        void Completed(HttpWebRequest req, Uri url, byte[] page)
        {
            if (req != request) return; // stopped, disposed or replaced by a newer navigation
            request = null;
            content = page;
            Url = url;
            Document = new HtmlDocument(Encoding.UTF8.GetString(page));
            IsBusy = false;
            ReadyState = WebBrowserReadyState.Complete;
            // An exception from a handler reaches Application.ThreadException, as from the control's own window.
            try { DocumentCompleted?.Invoke(this, new WebBrowserDocumentCompletedEventArgs(url)); }
            catch (Exception ex) { Application.OnThreadException(ex); }
        }

        public void Stop()
        {
            var req = request;
            request = null;
            IsBusy = false;
            req?.Abort();
        }

        public void Dispose() { Stop(); }
    }

    public class HtmlDocument
    {
        static readonly RegexOptions Opt = RegexOptions.IgnoreCase | RegexOptions.Singleline;

        public HtmlDocument(string html)
        {
            Title = Text(Regex.Match(html, "<title[^>]*>(.*?)</title>", Opt).Groups[1].Value);
            Body = new HtmlElement(Regex.Match(html, "<body[^>]*>(.*?)(</body>|$)", Opt).Groups[1].Value);
        }

        public string Title { get; }
        public HtmlElement Body { get; }

        // The text a browser shows: white space collapsed, a line break for <br> and the end of each block.
        internal static string Text(string html)
        {
            html = Regex.Replace(html, @"\s+", " ");
            html = Regex.Replace(html, @"\s*<(br|/p|/div|/li|/tr|/h\d)\b[^>]*>\s*", "\r\n", Opt);
            return WebUtility.HtmlDecode(Regex.Replace(html, "<[^>]*>", "")).Trim();
        }
    }

    public class HtmlElement
    {
        public HtmlElement(string html) { InnerText = HtmlDocument.Text(html); }
        public string InnerText { get; }
    }
}
