using System;
using System.IO;
using System.IO.Pipes;
using System.Threading;

namespace NorriRio
{
    /// <summary>
    /// The server side of ecoConnect: serves the pipe "norririoConnector1.5", says READY, reads
    /// the argument line of a second start and answers 0 when it was opened, 1 when not.
    /// </summary>
    public sealed class Connector : IDisposable
    {
        public const string PipeName = "norririoConnector1.5";
        private readonly Func<string[], bool> _open;
        private volatile bool _stopped;
        private NamedPipeServerStream _pipe;

        public Connector(Func<string[], bool> open)
        {
            _open = open;
            new Thread(Serve) { IsBackground = true, Name = PipeName }.Start();
        }

        private void Serve()
        {
            while (!_stopped)
            {
                try
                {
                    using (_pipe = new NamedPipeServerStream(PipeName, PipeDirection.InOut, 1))
                    {
                        _pipe.WaitForConnection();
                        StreamWriter writer = new StreamWriter(_pipe) { AutoFlush = true };
                        StreamReader reader = new StreamReader(_pipe);
                        writer.WriteLine("NorriRio READY");
                        string line = reader.ReadLine();
                        writer.WriteLine(line != null && Open(line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) ? "0" : "1");
                    }
                }
                catch (Exception)
                {
                    // A client that went away, or a pipe closed by Dispose: serve the next one.
                    if (!_stopped) Thread.Sleep(100);
                }
            }
        }

        private bool Open(string[] args)
        {
            try
            {
                return _open(args);
            }
            catch (Exception)
            {
                return false;
            }
        }

        public void Dispose()
        {
            _stopped = true;
            if (_pipe != null) _pipe.Dispose();
        }
    }
}
