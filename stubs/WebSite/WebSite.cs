// Stand-in for the maker's web site, which cannot be had here. It listens on 127.0.0.1 only:
//   POST .../responder.php    the licensing responder: it always refuses and grants no licence;
//   POST .../errorreport.php  the error-report receiver: appends the posted fields to errorreports.txt;
//   GET  any path             the file at that path in the served folder (download/ITA/version.xml, the setup).
// Usage: mono WebSite.exe <port> <folder>
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;

namespace WebSite
{
    public class WebSite
    {
        public const string ReportsFile = "errorreports.txt";
        private readonly HttpListener listener = new HttpListener();
        private readonly string folder;

        public WebSite(int port, string folder)
        {
            this.folder = folder;
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        }

        public static void Main(string[] args)
        {
            var site = new WebSite(int.Parse(args[0]), args[1]);
            site.Start();
            Console.WriteLine("Serving " + args[1] + " on http://127.0.0.1:" + args[0] + "/");
            Thread.Sleep(Timeout.Infinite);
        }

        public void Start()
        {
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Stop()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    Answer(context.Request, context.Response);
                }
                finally
                {
                    context.Response.Close();
                }
            }
        }

        private void Answer(HttpListenerRequest request, HttpListenerResponse response)
        {
            string path = Uri.UnescapeDataString(request.Url.AbsolutePath);
            if (request.HttpMethod == "POST")
            {
                string body;
                using (var reader = new StreamReader(request.InputStream, Encoding.UTF8))
                    body = reader.ReadToEnd();
                if (path.EndsWith("/responder.php"))
                {
                    Write(response, "Activation refused: this server grants no licence. Received " + body.Replace("&", ", "));
                    return;
                }
                if (path.EndsWith("/errorreport.php"))
                {
                    lock (this)
                        File.AppendAllText(Path.Combine(folder, ReportsFile), body.Replace("&", Environment.NewLine) + Environment.NewLine + "--" + Environment.NewLine);
                    Write(response, "Error report received.");
                    return;
                }
            }
            string file = Path.Combine(folder, path.TrimStart('/'));
            if (request.HttpMethod != "GET" || !File.Exists(file))
            {
                response.StatusCode = 404;
                Write(response, "Not found");
                return;
            }
            byte[] content = File.ReadAllBytes(file);
            response.ContentLength64 = content.Length;
            response.OutputStream.Write(content, 0, content.Length);
        }

        private static void Write(HttpListenerResponse response, string text)
        {
            byte[] content = Encoding.UTF8.GetBytes(text);
            response.ContentType = "text/plain; charset=utf-8";
            response.ContentLength64 = content.Length;
            response.OutputStream.Write(content, 0, content.Length);
        }
    }
}
