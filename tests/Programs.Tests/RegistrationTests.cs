using System;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using GALRIRIX.GARTARO.Registration;
using Xunit;

namespace Programs.Tests
{
    public class RegistrationTests
    {
        [Fact]
        public void Registration_call_reaches_the_server_over_http_1_0_and_a_refusal_surfaces()
        {
            var port = FreePort();
            var listener = new HttpListener();
            listener.Prefixes.Add("http://localhost:" + port + "/");
            listener.Start();
            try
            {
                var served = listener.GetContextAsync().ContinueWith(t =>
                {
                    var request = t.Result.Request;
                    var seen = request.ProtocolVersion + " " + request.Headers["SOAPAction"];
                    t.Result.Response.StatusCode = 403;
                    t.Result.Response.Close();
                    return seen;
                });
                var client = new RegSrv { Url = "http://localhost:" + port + "/regservice2/index.asmx" };

                Assert.ThrowsAny<WebException>(() => client.GetAccountDOC("A-1", "7"));
                Assert.Equal("1.0 \"http://tempuri.org/GetAccountDOC\"", served.Result);
            }
            finally
            {
                listener.Close();
            }
        }

        private static int FreePort()
        {
            var socket = new TcpListener(IPAddress.Loopback, 0);
            socket.Start();
            var port = ((IPEndPoint)socket.LocalEndpoint).Port;
            socket.Stop();
            return port;
        }
    }
}
