using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GALRIRIX.GARTARO.Support;
using Xunit;

namespace Parts.Tests
{
    public class DiagnosticAPITests
    {
        static string Listen(string reply, out Task<string> body)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            string url = "http://127.0.0.1:" + port + "/diag/";
            var listener = new HttpListener();
            listener.Prefixes.Add(url);
            listener.Start();
            body = Task.Run(() =>
            {
                HttpListenerContext ctx = listener.GetContext();
                string text = new StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd();
                byte[] answer = Encoding.UTF8.GetBytes(reply);
                ctx.Response.ContentType = "application/json";
                ctx.Response.ContentLength64 = answer.Length;
                ctx.Response.KeepAlive = false;
                ctx.Response.OutputStream.Write(answer, 0, answer.Length);
                ctx.Response.Close();
                listener.Stop();
                return text;
            });
            return url;
        }

        [Fact]
        public void Send_posts_the_report_fields_and_the_attached_file()
        {
            Task<string> body;
            DiagnosticAPI.URLToUploadDiagnostic = Listen("{\"success\":true}", out body);
            string log = Path.GetTempFileName();
            File.WriteAllText(log, "log line");
            var info = new DiagnosticExtraInfo("ivanov", "GARTARO", "6.3");
            info.Files.Add(log);

            DiagnosticAPI.Send(info);

            string sent = body.Result;
            Assert.Contains("name=\"names\"\r\n\r\nivanov", sent);
            Assert.Contains("name=\"product_version\"\r\n\r\n6.3", sent);
            Assert.Contains("filename=\"" + Path.GetFileName(log) + "\"", sent);
            Assert.Contains("log line", sent);
            Assert.DoesNotContain("name=\"module\"", sent);
        }

        [Fact]
        public void Send_throws_the_message_of_a_refused_report()
        {
            Task<string> body;
            DiagnosticAPI.URLToUploadDiagnostic = Listen("{\"success\":false,\"message\":\"no contract\"}", out body);

            Exception e = Assert.ThrowsAny<Exception>(() => DiagnosticAPI.Send(new DiagnosticExtraInfo()));
            Assert.Equal("no contract", e.Message);
        }
    }
}
