// Part of the web stand-in (see Program.cs): the mail server for the program's SMTP path. A plain
// SMTP listener on 127.0.0.1 (--SmtpPort, default 2525; 0 turns it off) taking EHLO/HELO, AUTH
// LOGIN/PLAIN (any account), MAIL, RCPT, DATA, RSET, NOOP and QUIT; each message it receives is
// kept as an .eml file, envelope first, in the state's "smtp" folder.
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace WebApi
{
    static class Smtp
    {
        public static void Start(string dir, int port)
        {
            if (port <= 0) return;
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Task.Run(async () =>
            {
                while (true)
                {
                    var client = await listener.AcceptTcpClientAsync();
                    _ = Task.Run(() => Serve(client, dir));
                }
            });
        }

        static async Task Serve(TcpClient client, string dir)
        {
            using (client)
            {
                var stream = client.GetStream();
                var r = new StreamReader(stream, Encoding.UTF8);
                var w = new StreamWriter(stream, new UTF8Encoding(false)) { AutoFlush = true, NewLine = "\r\n" };
                await w.WriteLineAsync("220 127.0.0.1 SMTP stand-in ready");
                string from = null, line;
                var to = new List<string>();
                while ((line = await r.ReadLineAsync()) != null)
                {
                    var verb = line.Split(' ')[0].ToUpperInvariant();
                    var arg = line.Length > verb.Length ? line.Substring(verb.Length).Trim() : "";
                    switch (verb)
                    {
                        case "EHLO":
                            await w.WriteLineAsync("250-127.0.0.1\r\n250-AUTH LOGIN PLAIN\r\n250-8BITMIME\r\n250 SIZE 52428800");
                            break;
                        case "HELO":
                            await w.WriteLineAsync("250 127.0.0.1");
                            break;
                        case "AUTH":
                            var mech = arg.Split(' ');
                            if (mech[0].ToUpperInvariant() == "LOGIN")
                            {
                                if (mech.Length < 2) { await w.WriteLineAsync("334 VXNlcm5hbWU6"); await r.ReadLineAsync(); }
                                await w.WriteLineAsync("334 UGFzc3dvcmQ6");
                                await r.ReadLineAsync();
                            }
                            else if (mech.Length < 2)
                            {
                                await w.WriteLineAsync("334 ");
                                await r.ReadLineAsync();
                            }
                            // Answers 235 to any credentials and drops the lines read for them
                            // unchecked, whereas a standard SMTP server refuses wrong credentials
                            // with 535.
                            await w.WriteLineAsync("235 2.7.0 Authentication successful");
                            break;
                        case "MAIL":
                            from = Address(arg);
                            to.Clear();
                            await w.WriteLineAsync("250 2.1.0 OK");
                            break;
                        case "RCPT":
                            if (from == null) { await w.WriteLineAsync("503 5.5.1 MAIL first"); break; }
                            to.Add(Address(arg));
                            await w.WriteLineAsync("250 2.1.5 OK");
                            break;
                        case "DATA":
                            if (to.Count == 0) { await w.WriteLineAsync("503 5.5.1 RCPT first"); break; }
                            await w.WriteLineAsync("354 End data with <CR><LF>.<CR><LF>");
                            var msg = new StringBuilder();
                            msg.Append("X-Envelope-From: ").Append(from).Append("\r\nX-Envelope-To: ").Append(string.Join(", ", to)).Append("\r\n");
                            while ((line = await r.ReadLineAsync()) != null && line != ".")
                                msg.Append(line.StartsWith("..") ? line.Substring(1) : line).Append("\r\n");
                            Directory.CreateDirectory(dir);
                            await File.WriteAllTextAsync(Path.Combine(dir, $"{DateTime.UtcNow:yyyyMMddHHmmssfff}-{Guid.NewGuid():N}.eml"), msg.ToString());
                            from = null;
                            to.Clear();
                            await w.WriteLineAsync("250 2.0.0 OK: queued");
                            break;
                        case "RSET":
                            from = null;
                            to.Clear();
                            await w.WriteLineAsync("250 2.0.0 OK");
                            break;
                        case "NOOP":
                            await w.WriteLineAsync("250 2.0.0 OK");
                            break;
                        case "QUIT":
                            await w.WriteLineAsync("221 2.0.0 Bye");
                            return;
                        default:
                            await w.WriteLineAsync("502 5.5.2 Command not recognised");
                            break;
                    }
                }
            }
        }

        /// <summary>The address of "FROM:&lt;a@b&gt;" or "TO:&lt;a@b&gt; ...".</summary>
        static string Address(string arg)
        {
            int i = arg.IndexOf('<'), j = arg.IndexOf('>');
            return i >= 0 && j > i ? arg.Substring(i + 1, j - i - 1) : arg.Substring(arg.IndexOf(':') + 1).Trim();
        }
    }
}
