// Stand-in for the update web server that 010_QDVWebInstaller downloads from. Usage: UpdateServer <port> <folder>
// At start it publishes every file under <folder>; on 127.0.0.1:<port> it serves, under Official_V4/ and Beta_V4/,
// the list page updateWebInstaller.htm (one line a file: id|path|SHA-1|chunks|size|SHA-1, the path with "\",
// chunks 0 for a file of one page) and the file pages <id>.htm or, for a file over 512000 bytes, <id>_<n>.htm.
// A file page holds the bytes in base64.
// Each request is logged on standard output.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;

namespace UpdateServer
{
    static class Program
    {
        const int ChunkSize = 512000;
        // The installer cuts the page 33 characters before its end.
        const string Tail = "</p>\r\n</body>\r\n</html>\r\n<!---->\r\n";

        static void Main(string[] args)
        {
            int port = int.Parse(args[0]);
            string folder = Path.GetFullPath(args[1]);
            var files = Directory.GetFiles(folder, "*", SearchOption.AllDirectories).OrderBy(f => f, StringComparer.Ordinal).ToArray();
            var paths = files.Select(f => f.Substring(folder.Length).TrimStart('/').Replace('/', '\\')).ToArray();
            var list = new StringBuilder();
            for (int i = 0; i < files.Length; i++)
            {
                long size = new FileInfo(files[i]).Length;
                string sha;
                using (var s = File.OpenRead(files[i])) sha = BitConverter.ToString(SHA1.Create().ComputeHash(s)).Replace("-", "");
                long chunks = size > ChunkSize ? (size + ChunkSize - 1) / ChunkSize : 0;
                list.Append(WebUtility.HtmlEncode($"File{i + 1}|{paths[i]}|{sha}|{chunks}|{size}|{sha}")).Append("<br>\r\n");
            }
            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Start();
            Console.WriteLine($"Serving {files.Length} files of {folder} on http://127.0.0.1:{port}/");
            while (true)
            {
                var ctx = listener.GetContext();
                string page = null;
                var m = System.Text.RegularExpressions.Regex.Match(ctx.Request.Url.AbsolutePath, @"^/(Official|Beta)_V4/(?:(updateWebInstaller)|File(\d+)(?:_(\d+))?)\.htm$");
                int index = m.Groups[3].Success ? int.Parse(m.Groups[3].Value) - 1 : -1;
                if (m.Groups[2].Success)
                    page = Page("Installer_QDV7", "\r\n" + list);
                else if (index >= 0 && index < files.Length && File.Exists(files[index]))
                    page = FilePage(files[index], paths[index], m.Groups[4].Success ? int.Parse(m.Groups[4].Value) : 0);
                ctx.Response.StatusCode = page == null ? 404 : 200;
                Console.WriteLine($"{ctx.Request.HttpMethod} {ctx.Request.Url.AbsolutePath} {ctx.Response.StatusCode}");
                byte[] body = Encoding.UTF8.GetBytes(page ?? Page("404 Not Found", "Not found"));
                ctx.Response.ContentType = "text/html; charset=utf-8";
                ctx.Response.ContentLength64 = body.Length;
                try { ctx.Response.OutputStream.Write(body, 0, body.Length); ctx.Response.Close(); }
                catch (Exception ex) { Console.WriteLine("  not sent: " + ex.Message); } // the client went away
            }
        }

        static string Page(string title, string body) =>
            "<html><head><title>" + WebUtility.HtmlEncode(title) + "</title></head><body>" + body + "</body></html>\r\n";

        // One page for a whole file (chunk 0) or chunk n of a larger one; null past the file's chunks.
        static string FilePage(string file, string path, int chunk)
        {
            byte[] data = File.ReadAllBytes(file);
            bool chunked = data.Length > ChunkSize;
            if (chunked != (chunk > 0) || (long)(chunk - 1) * ChunkSize >= data.Length) return null;
            int start = chunked ? (chunk - 1) * ChunkSize : 0;
            int length = chunked ? Math.Min(ChunkSize, data.Length - start) : data.Length;
            string title = "Update_QDV7_File:" + path + (chunked ? "_" + chunk : "");
            return "<html><head><title>" + WebUtility.HtmlEncode(title) + "</title></head><body>\r\n<p>" + Convert.ToBase64String(data, start, length) + Tail;
        }
    }
}
