// Stand-in for Microsoft SQL Server written for this project: listens on 127.0.0.1:<port> and keeps each
// database as a SQLite file in <datafolder>. Usage: SqlServer <port> <datafolder>
using System.Net;
using System.Net.Sockets;
using System.Text;
using SqlServer;

if (args.Length < 2 || !int.TryParse(args[0], out var port)) { Console.Error.WriteLine("usage: SqlServer <port> <datafolder>"); return 2; }
var dir = Path.GetFullPath(args[1]);
Directory.CreateDirectory(dir);
Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
SQLitePCL.Batteries_V2.Init();
Dbs.Init(dir);
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start(512);
Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, data in {dir}");
while (true)
{
	var c = listener.AcceptTcpClient();
	c.NoDelay = true;
	new Thread(() => new Session(c).Run()) { IsBackground = true }.Start();
}
