// Stand-in for this machine: the mail server the programs send to (SMTP). A small SMTP sink on
// 127.0.0.1 that takes every message and writes it, as received, to a .eml file in a folder.
// Usage: dotnet SmtpSink.dll --port 2525 --dir .run/mail
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;

/// <summary>
/// Every command this sink does not match, RSET and NOOP included, gets 250, and addresses are
/// never checked, unlike an SMTP server, which answers an unknown command with an error.
/// </summary>
static class Program
{
    static async Task Main(string[] args)
    {
        int port = 2525;
        string dir = "mail";
        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            if (args[i] == "--port") port = int.Parse(args[i + 1]);
            if (args[i] == "--dir") dir = args[i + 1];
        }
        Directory.CreateDirectory(dir);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        while (true)
        {
            var client = await listener.AcceptTcpClientAsync();
            _ = Task.Run(() => Serve(client, dir));
        }
    }

    static async Task Serve(TcpClient client, string dir)
    {
        using (client)
        using (var stream = client.GetStream())
        using (var reader = new StreamReader(stream, Encoding.UTF8))
        using (var writer = new StreamWriter(stream, new UTF8Encoding(false)) { NewLine = "\r\n", AutoFlush = true })
        {
            await writer.WriteLineAsync("220 localhost SMTP sink");
            var envelope = new StringBuilder();
            string line;
            while ((line = await reader.ReadLineAsync()) != null)
            {
                string verb = line.Length >= 4 ? line.Substring(0, 4).ToUpperInvariant() : line.ToUpperInvariant();
                switch (verb)
                {
                    case "EHLO":
                    case "HELO":
                        await writer.WriteLineAsync("250 localhost");
                        break;
                    case "MAIL":
                    case "RCPT":
                        envelope.AppendLine("X-Envelope: " + line);
                        await writer.WriteLineAsync("250 OK");
                        break;
                    // DATA is taken even with no MAIL or RCPT before it, where an SMTP server
                    // answers it with a bad-sequence error.
                    case "DATA":
                        await writer.WriteLineAsync("354 End data with <CR><LF>.<CR><LF>");
                        var message = new StringBuilder(envelope.ToString());
                        while ((line = await reader.ReadLineAsync()) != null && line != ".")
                            message.AppendLine(line.StartsWith("..") ? line.Substring(1) : line);
                        string name = DateTime.UtcNow.ToString("yyyyMMddHHmmssfff") + "-" + Guid.NewGuid().ToString("N") + ".eml";
                        await File.WriteAllTextAsync(Path.Combine(dir, name), message.ToString());
                        envelope.Clear();
                        await writer.WriteLineAsync("250 OK queued");
                        break;
                    case "QUIT":
                        await writer.WriteLineAsync("221 Bye");
                        return;
                    default:
                        await writer.WriteLineAsync("250 OK");
                        break;
                }
            }
        }
    }
}
