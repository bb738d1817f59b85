// STAND-IN for SQL Server, which is not to be had here. Not a database server: a console program
// that listens on 127.0.0.1 only and answers, over the part of the TDS protocol (7.4) that
// System.Data.SqlClient uses, the stored procedures that the C6 programs call (see Procedures.cs).
// Each procedure does its work on rows kept in plain table files in one data folder (see
// Tables.cs), readable and writable by hand; every database name of a connection string shares
// that folder. No encryption, no SQL batches, no sign-in check: any user and password get in.
//
//     mono SqlServer.exe <port> <data folder>

using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            int port;
            if (args.Length != 2 || !int.TryParse(args[0], out port) || !Directory.Exists(args[1]))
            {
                Console.Error.WriteLine("usage: SqlServer.exe <port> <data folder>  (the folder must exist)");
                return 1;
            }
            var procedures = new Procedures(Path.GetFullPath(args[1]));
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in on 127.0.0.1:{0}, tables in {1}", port, Path.GetFullPath(args[1]));
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                var thread = new Thread(() =>
                {
                    try
                    {
                        using (client)
                            new TdsConnection(client.GetStream(), procedures).Run();
                    }
                    catch (IOException) { }
                    catch (Exception ex) { Console.Error.WriteLine(ex); }
                });
                thread.IsBackground = true;
                thread.Start();
            }
        }
    }
}
