// Stand-in for the map tile servers that the tile-server plug-ins (ArcGis, YahooServer, AskServer, GoogleServer) download from.
// Those servers can't be reached here, so this is a small HTTP proxy on 127.0.0.1: the plug-ins
// keep their own URLs and reach it through the default web proxy setting. It answers every tile
// URL with a PNG image computed from the URL, and a URL with a negative number in its path or
// query with 404 text/plain. CONNECT (https) is answered with TLS under a certificate for the
// asked host, signed by a CA made at start and written to a file for `cert-sync --user`.
// Every URL asked is printed and kept in Urls.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Mono.Security.X509;
using Mono.Security.X509.Extensions;

namespace TileStandIn
{
    public class TileProxy
    {
        public readonly List<string> Urls = new List<string>();
        public readonly int Port;
        readonly TcpListener listener;
        readonly RSA caKey = new RSACryptoServiceProvider(2048);
        readonly string caName = "Tile stand-in CA " + Guid.NewGuid();

        public TileProxy(int port, string caFile)
        {
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            byte[] caCert = MakeCertificate(caName, null, caKey);
            File.WriteAllText(caFile, "-----BEGIN CERTIFICATE-----\n" +
                Convert.ToBase64String(caCert, Base64FormattingOptions.InsertLineBreaks) + "\n-----END CERTIFICATE-----\n");
            new Thread(() => { while (true) ThreadPool.QueueUserWorkItem(Serve, listener.AcceptTcpClient()); }) { IsBackground = true }.Start();
        }

        static void Main(string[] args)
        {
            var proxy = new TileProxy(args.Length > 0 ? int.Parse(args[0]) : 8888, args.Length > 1 ? args[1] : "tile-standin-ca.pem");
            Console.WriteLine("Tile stand-in listening on 127.0.0.1:" + proxy.Port);
            Thread.Sleep(Timeout.Infinite);
        }

        // A CA certificate when host is null, else a certificate for host signed by the CA.
        byte[] MakeCertificate(string name, string host, RSA key)
        {
            var builder = new X509CertificateBuilder(3);
            builder.SerialNumber = Guid.NewGuid().ToByteArray();
            builder.IssuerName = "CN=" + caName;
            builder.SubjectName = "CN=" + name;
            builder.SubjectPublicKey = key;
            builder.NotBefore = DateTime.UtcNow.AddDays(-1);
            builder.NotAfter = DateTime.UtcNow.AddYears(1);
            builder.Hash = "SHA256";
            if (host == null)
                builder.Extensions.Add(new BasicConstraintsExtension { CertificateAuthority = true });
            else
                builder.Extensions.Add(new SubjectAltNameExtension(null, new[] { host }, null, null));
            return builder.Sign(caKey);
        }

        void Serve(object state)
        {
            using (var client = (TcpClient)state)
            try
            {
                Stream stream = client.GetStream();
                string[] request = ReadHead(stream).Split(' ');
                string url = request[1];
                if (request[0] == "CONNECT")
                {
                    string host = url.Split(':')[0];
                    Write(stream, "HTTP/1.1 200 Connection established\r\n\r\n", null);
                    var key = new RSACryptoServiceProvider(2048);
                    var pfx = new PKCS12 { Password = "tile" };
                    pfx.AddCertificate(new Mono.Security.X509.X509Certificate(MakeCertificate(host, host, key)));
                    pfx.AddPkcs8ShroudedKeyBag(key);
                    var certificate = new X509Certificate2(pfx.GetBytes(), "tile");
                    var tls = new SslStream(stream);
                    tls.AuthenticateAsServer(certificate);
                    stream = tls;
                    url = "https://" + host + ReadHead(stream).Split(' ')[1];
                }
                lock (Urls) Urls.Add(url);
                Console.WriteLine(url);
                if (Regex.IsMatch(url.Substring(url.IndexOf('/', 8)), @"[/=]-\d"))
                    Write(stream, "HTTP/1.1 404 Not Found\r\nContent-Type: text/plain\r\n", Encoding.ASCII.GetBytes("No tile here: " + url));
                else
                    Write(stream, "HTTP/1.1 200 OK\r\nContent-Type: image/png\r\n", Tile(url));
                stream.Flush();
                stream.Close();
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
            }
        }

        // Reads the request line and headers, returns the request line.
        static string ReadHead(Stream stream)
        {
            var head = new StringBuilder();
            while (!head.ToString().EndsWith("\r\n\r\n"))
                head.Append((char)stream.ReadByte());
            return head.ToString().Split('\r')[0];
        }

        static void Write(Stream stream, string head, byte[] body)
        {
            if (body != null) head += "Content-Length: " + body.Length + "\r\nConnection: close\r\n\r\n";
            byte[] bytes = Encoding.ASCII.GetBytes(head);
            stream.Write(bytes, 0, bytes.Length);
            if (body != null) stream.Write(body, 0, body.Length);
        }

        // A 256 x 256 tile whose colours come from the URL's hash.
        static byte[] Tile(string url)
        {
            byte[] hash = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(url));
            using (var bitmap = new Bitmap(256, 256))
            using (var graphics = Graphics.FromImage(bitmap))
            using (var memory = new MemoryStream())
            {
                graphics.Clear(Color.FromArgb(hash[0], hash[1], hash[2]));
                graphics.FillRectangle(new SolidBrush(Color.FromArgb(hash[3], hash[4], hash[5])), hash[6], hash[7], 64, 64);
                bitmap.Save(memory, ImageFormat.Png);
                return memory.ToArray();
            }
        }
    }
}
