using System;
using System.IO;
using System.IO.Pipes;
using System.Threading;

namespace MelmeTia
{
    /// <summary>
    /// A named-pipe server: each client that connects writes one value (as text), which is handed to
    /// OnRequest on the thread that called Start (the form's UI thread), then the pipe waits for the next client.
    /// </summary>
    public class NamedPipe<T>
    {
        public enum NameTypes
        {
            PipeType1
        }

        public delegate void Request(T value);

        public event Request OnRequest;

        private readonly string pipeName;
        private SynchronizationContext context;
        private Thread listenThread;

        public NamedPipe(NameTypes nameType)
        {
            pipeName = "TraceVoice_" + nameType;
        }

        public void Start()
        {
            context = SynchronizationContext.Current ?? new SynchronizationContext();
            listenThread = new Thread(Listen) { IsBackground = true, Name = pipeName };
            listenThread.Start();
        }

        private void Listen()
        {
            while (true)
            {
                try
                {
                    using (var server = new NamedPipeServerStream(pipeName, PipeDirection.In, 1))
                    {
                        server.WaitForConnection();
                        string text;
                        using (var reader = new StreamReader(server))
                        {
                            text = reader.ReadToEnd();
                        }
                        T value = (T)Convert.ChangeType(text.Trim(), typeof(T));
                        context.Post(state => OnRequest?.Invoke((T)state), value);
                    }
                }
                catch (Exception ex)
                {
                    Utility.AddToDiagnosticsLog("ERROR Inside NamedPipe " + pipeName + ":" + ex.Message);
                    Thread.Sleep(1000);
                }
            }
        }
    }
}
