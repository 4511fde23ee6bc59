// Small web host for the stand-in web services (xsp4 does not start with this Mono): creates the
// ASP.NET runtime over a site folder (ApplicationHost), listens with HttpListener on 127.0.0.1 and
// hands each request to HttpRuntime.ProcessRequest.
// Usage: mono <site>/bin/AsmxHost.exe <site folder> <port> [data folder]
// (the exe must sit in the site's bin/; the data folder reaches the site as the application domain's
// "DataFolder" data).
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using System.Web;
using System.Web.Hosting;

namespace AsmxHost
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string site = Path.GetFullPath(args[0]);
            int port = int.Parse(args[1]);
            var host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), "/", site);
            if (args.Length > 2)
                host.SetDataFolder(Path.GetFullPath(args[2]));
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("http://127.0.0.1:" + port + "/ serves " + site);
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Serve(host, context));
            }
        }

        private static void Serve(Host host, HttpListenerContext context)
        {
            try
            {
                var body = new MemoryStream();
                context.Request.InputStream.CopyTo(body);
                var headers = new List<string>();
                foreach (string name in context.Request.Headers.AllKeys)
                {
                    headers.Add(name);
                    headers.Add(context.Request.Headers[name]);
                }
                Answer answer = host.Process(context.Request.HttpMethod, context.Request.Url.AbsolutePath.TrimStart('/'),
                    context.Request.Url.Query.TrimStart('?'), headers.ToArray(), body.ToArray(), context.Request.Url.Port);
                context.Response.StatusCode = answer.Status;
                for (int i = 0; i + 1 < answer.Headers.Length; i += 2)
                {
                    switch (answer.Headers[i].ToLowerInvariant())
                    {
                        case "content-length": case "transfer-encoding": case "connection": case "keep-alive": case "server": case "date":
                            break;
                        case "content-type":
                            context.Response.ContentType = answer.Headers[i + 1];
                            break;
                        default:
                            context.Response.AddHeader(answer.Headers[i], answer.Headers[i + 1]);
                            break;
                    }
                }
                context.Response.ContentLength64 = answer.Body.Length;
                context.Response.OutputStream.Write(answer.Body, 0, answer.Body.Length);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                try { context.Response.StatusCode = 500; } catch { }
            }
            finally
            {
                context.Response.Close();
            }
        }
    }

    /// <summary>
    /// What the ASP.NET side sends back for one request: status, header name/value pairs and body.
    /// </summary>
    [Serializable]
    public class Answer
    {
        public int Status = 200;
        public string[] Headers = new string[0];
        public byte[] Body = new byte[0];
    }

    /// <summary>
    /// Lives in the site's application domain and runs each request there.
    /// </summary>
    public class Host : MarshalByRefObject
    {
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public void SetDataFolder(string folder)
        {
            AppDomain.CurrentDomain.SetData("DataFolder", folder);
        }

        public Answer Process(string verb, string page, string query, string[] headers, byte[] body, int port)
        {
            var request = new Request(verb, page, query, headers, body, port);
            HttpRuntime.ProcessRequest(request);
            request.Done.WaitOne();
            return request.Answer;
        }
    }

    /// <summary>
    /// A SimpleWorkerRequest that also passes the verb, headers and POST body in, and collects status,
    /// headers and body bytes out.
    /// </summary>
    public class Request : SimpleWorkerRequest
    {
        private readonly string verb;
        private readonly string page;
        private readonly Dictionary<string, string> headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private readonly byte[] body;
        private readonly int port;
        private readonly MemoryStream output = new MemoryStream();
        private readonly List<string> outputHeaders = new List<string>();
        public readonly Answer Answer = new Answer();
        public readonly ManualResetEvent Done = new ManualResetEvent(false);

        public Request(string verb, string page, string query, string[] headers, byte[] body, int port)
            : base(page, query, TextWriter.Null)
        {
            this.verb = verb;
            this.page = page;
            this.body = body;
            this.port = port;
            for (int i = 0; i + 1 < headers.Length; i += 2)
                this.headers[headers[i]] = headers[i + 1];
        }

        public override string GetHttpVerbName() { return verb; }
        public override string GetUriPath() { return "/" + page; }
        public override string GetFilePath() { return "/" + page; }
        public override string GetPathInfo() { return ""; }
        public override string GetFilePathTranslated() { return Path.Combine(HttpRuntime.AppDomainAppPath, page); }
        public override int GetLocalPort() { return port; }
        public override string GetLocalAddress() { return "127.0.0.1"; }
        public override string GetServerName() { return "127.0.0.1"; }

        public override string GetKnownRequestHeader(int index)
        {
            return GetUnknownRequestHeader(GetKnownRequestHeaderName(index));
        }

        public override string GetUnknownRequestHeader(string name)
        {
            string value;
            headers.TryGetValue(name, out value);
            return value;
        }

        public override string[][] GetUnknownRequestHeaders()
        {
            var unknown = new List<string[]>();
            foreach (KeyValuePair<string, string> header in headers)
                if (GetKnownRequestHeaderIndex(header.Key) < 0)
                    unknown.Add(new[] { header.Key, header.Value });
            return unknown.ToArray();
        }

        public override byte[] GetPreloadedEntityBody() { return body; }
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }
        public override int GetPreloadedEntityBodyLength() { return body.Length; }
        public override int GetTotalEntityBodyLength() { return body.Length; }
        public override int ReadEntityBody(byte[] buffer, int size) { return 0; }

        public override void SendStatus(int statusCode, string statusDescription) { Answer.Status = statusCode; }

        public override void SendKnownResponseHeader(int index, string value)
        {
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
        }

        public override void SendUnknownResponseHeader(string name, string value)
        {
            outputHeaders.Add(name);
            outputHeaders.Add(value);
        }

        public override void SendResponseFromMemory(byte[] data, int length)
        {
            output.Write(data, 0, length);
        }

        public override void EndOfRequest()
        {
            Answer.Headers = outputHeaders.ToArray();
            Answer.Body = output.ToArray();
            Done.Set();
        }
    }
}
