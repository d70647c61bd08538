/*
 * Forwards all command-line arguments over a local named pipe and returns the server's reply as
 * the exit code. The server must first send a line ending in READY; the arguments then go as one
 * line, and the next line read is parsed as the integer result.
 */
using System;
using System.IO;
using System.IO.Pipes;

namespace ecoConnect {
    class Program {
        static int Main( string[] args ) {
            if( args.Length == 0 ) {
                return 1;
            }

            string argumentString = "";
            foreach( string arg in args ) {
                // Each argument gets a trailing space, so "a b" is sent as "a b ".
                argumentString = argumentString + arg + " ";
            }

            using( NamedPipeClientStream pipeClient = new NamedPipeClientStream( ".", "norririoConnector1.5", PipeDirection.InOut, PipeOptions.None ) ) {
                try {
                    if( !pipeClient.IsConnected ) {
                        pipeClient.Connect( 1000 );
                    }

                    StreamWriter sWriter = new StreamWriter( pipeClient );
                    StreamReader sReader = new StreamReader( pipeClient );

                    string readyMessage = sReader.ReadLine();
                    // Without READY nothing is sent, yet a reply line is still read.
                    if( readyMessage.EndsWith( "READY" ) ) {
                        sWriter.WriteLine( argumentString );
                        sWriter.Flush();
                        if( Environment.OSVersion.Platform == PlatformID.Win32NT ) {
                            pipeClient.WaitForPipeDrain();
                        }
                    }

                    string returnCode = sReader.ReadLine();
                    pipeClient.Close();

                    return int.Parse( returnCode );
                } catch {
                    return 1;
                }
            }
        }
    }
}
