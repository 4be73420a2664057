// Stand-in for every remote service the suite calls (portal, Tele@ctes/SPF/SAFER REST, CDC and
// WSOID SOAP): one HTTP server on 127.0.0.1. Each service is a Service subclass in a file of its
// own, found by reflection and picked by the longest path prefix; each works on its own folder
// under the data folder given on the command line.
//   mono Server.exe PORT DATAFOLDER
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace Server
{
    public abstract class Service
    {
        /// <summary>Path prefix served, such as "/teleactes/".</summary>
        public abstract string Prefix { get; }
        /// <summary>The service's own folder under the data folder.</summary>
        public string Folder { get; internal set; }
        public abstract void Handle(HttpListenerContext context);

        protected static string ReadBody(HttpListenerRequest request, Encoding encoding = null)
        {
            using (var reader = new StreamReader(request.InputStream, encoding ?? request.ContentEncoding ?? Encoding.UTF8))
                return reader.ReadToEnd();
        }

        protected static void Reply(HttpListenerContext context, int status, string body, string contentType = "text/plain; charset=utf-8", Encoding encoding = null)
        {
            Reply(context, status, (encoding ?? Encoding.UTF8).GetBytes(body ?? ""), contentType);
        }

        protected static void Reply(HttpListenerContext context, int status, byte[] body, string contentType)
        {
            context.Response.StatusCode = status;
            context.Response.ContentType = contentType;
            if (body != null && body.Length > 0 && status != 204)
            {
                context.Response.ContentLength64 = body.Length;
                context.Response.OutputStream.Write(body, 0, body.Length);
            }
            context.Response.OutputStream.Close();
        }
    }

    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2) { Console.Error.WriteLine("Server PORT DATAFOLDER"); return 2; }
            Service[] services = typeof(Program).Assembly.GetTypes()
                .Where(t => t.IsSubclassOf(typeof(Service)) && !t.IsAbstract)
                .Select(t => (Service)Activator.CreateInstance(t))
                .OrderByDescending(s => s.Prefix.Length).ToArray();
            foreach (Service s in services)
            {
                s.Folder = Path.Combine(Path.GetFullPath(args[1]), s.Prefix.Trim('/').Replace('/', '_'));
                Directory.CreateDirectory(s.Folder);
            }
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + args[0] + "/");
            listener.Start();
            Console.WriteLine("listening on 127.0.0.1:" + args[0]);
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ =>
                {
                    string path = context.Request.Url.AbsolutePath;
                    // One request per connection: a client never reuses a connection the server is closing.
                    context.Response.KeepAlive = false;
                    Service service = services.FirstOrDefault(s => path.StartsWith(s.Prefix, StringComparison.OrdinalIgnoreCase));
                    try
                    {
                        if (service == null) { context.Response.StatusCode = 404; context.Response.Close(); }
                        else service.Handle(context);
                    }
                    catch (Exception ex)
                    {
                        Console.Error.WriteLine(path + ": " + ex);
                        try { context.Response.StatusCode = 500; context.Response.Close(); } catch { }
                    }
                });
            }
        }
    }
}
