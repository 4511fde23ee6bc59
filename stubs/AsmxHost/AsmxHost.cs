// Small web host for the stand-in web services (xsp4 does not start with this Mono):
// creates the ASP.NET runtime for a site folder, listens with HttpListener on 127.0.0.1
// and hands each request to HttpRuntime.ProcessRequest.
// Usage: mono <site>/bin/AsmxHost.exe <site folder> <port>   (the exe must sit in the site's bin/)
using System;
using System.IO;
using System.Net;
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
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("http://127.0.0.1:" + port + "/ serves " + site);
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                System.Threading.ThreadPool.QueueUserWorkItem(_ => Serve(host, context));
            }
        }

        private static void Serve(Host host, HttpListenerContext context)
        {
            try
            {
                var body = new MemoryStream();
                context.Request.InputStream.CopyTo(body);
                var headers = new string[context.Request.Headers.Count * 2];
                for (int i = 0; i < context.Request.Headers.Count; i++)
                {
                    headers[2 * i] = context.Request.Headers.GetKey(i);
                    headers[2 * i + 1] = context.Request.Headers.Get(i);
                }
                Answer answer = host.Process(context.Request.HttpMethod, context.Request.Url.AbsolutePath.TrimStart('/'),
                    context.Request.Url.Query.TrimStart('?'), headers, body.ToArray(), context.Request.Url.Port);
                context.Response.StatusCode = answer.Status;
                for (int i = 0; i < answer.Headers.Length; i += 2)
                    if (!string.Equals(answer.Headers[i], "Content-Length", StringComparison.OrdinalIgnoreCase))
                        context.Response.Headers[answer.Headers[i]] = answer.Headers[i + 1];
                context.Response.OutputStream.Write(answer.Body, 0, answer.Body.Length);
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
                context.Response.StatusCode = 500;
            }
            context.Response.Close();
        }
    }

    [Serializable]
    public class Answer
    {
        public int Status = 200;
        public string[] Headers = new string[0];
        public byte[] Body = new byte[0];
    }

    /// <summary>
    /// Lives in the site's application domain.
    /// </summary>
    public class Host : MarshalByRefObject
    {
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public Answer Process(string verb, string page, string query, string[] headers, byte[] body, int port)
        {
            var answer = new Answer();
            var output = new MemoryStream();
            using (var writer = new StreamWriter(output))
            {
                HttpRuntime.ProcessRequest(new Request(page, query, writer, verb, headers, body, answer, port));
                writer.Flush();
            }
            answer.Body = output.ToArray();
            return answer;
        }
    }

    internal class Request : SimpleWorkerRequest
    {
        private readonly string verb;
        private readonly string[] headers;
        private readonly byte[] body;
        private readonly Answer answer;
        private readonly int port;
        private readonly System.Collections.Generic.List<string> responseHeaders = new System.Collections.Generic.List<string>();

        public Request(string page, string query, TextWriter output, string verb, string[] headers, byte[] body, Answer answer, int port)
            : base(page, query, output)
        {
            this.port = port;
            this.verb = verb;
            this.headers = headers;
            this.body = body;
            this.answer = answer;
        }

        public override string GetHttpVerbName() { return verb; }
        public override int GetLocalPort() { return port; }
        public override string GetServerName() { return "127.0.0.1"; }

        public override string GetKnownRequestHeader(int index)
        {
            return GetUnknownRequestHeader(GetKnownRequestHeaderName(index));
        }

        public override string GetUnknownRequestHeader(string name)
        {
            for (int i = 0; i < headers.Length; i += 2)
                if (string.Equals(headers[i], name, StringComparison.OrdinalIgnoreCase))
                    return headers[i + 1];
            return null;
        }

        public override byte[] GetPreloadedEntityBody() { return body; }
        public override bool IsEntireEntityBodyIsPreloaded() { return true; }
        public override int GetPreloadedEntityBodyLength() { return body.Length; }
        public override int GetTotalEntityBodyLength() { return body.Length; }

        public override void SendStatus(int statusCode, string statusDescription) { answer.Status = statusCode; }

        public override void SendKnownResponseHeader(int index, string value)
        {
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value);
        }

        public override void SendUnknownResponseHeader(string name, string value)
        {
            responseHeaders.Add(name);
            responseHeaders.Add(value);
            answer.Headers = responseHeaders.ToArray();
        }
    }
}
