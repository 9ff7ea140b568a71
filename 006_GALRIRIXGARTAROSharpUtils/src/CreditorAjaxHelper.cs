/*
 * Lets a script in a hosted WebBrowser page make HTTP calls through .NET. The page calls ajax with
 * an options object, and a background loop picks it up and sends a GET or a POST. The status code
 * and body text then go back through the page's ajax_callback function, called on the UI thread.
 * Only one pending request is held, so a call made before the loop picks up the previous one
 * replaces it.
 */
using System;
using System.Net;
using System.Data;
using System.Text;
using System.Reflection;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Threading;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace GALRIRIX.GARTARO.SharpUtils
{
    [ComVisible(true)]
    public class CreditorAjaxHelper : IExternalCreditorAjaxHelper
    {
        WebBrowser browser;

        BackgroundWorker bg_worker;

        private static string GetResponse(string url, out HttpStatusCode status)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            return GetResponse(request, out status);
        }
        /// <summary>
        /// A 200 response returns the whole body; any other status returns at most its first 100
        /// lines.
        /// </summary>
        private static string ReadStream(HttpStatusCode status, StreamReader readStream)
        {
            if (HttpStatusCode.OK == status)
            {
                return readStream.ReadToEnd();
            }
            else
            {
                var error = new StringBuilder();
                for (int i = 0; i < 100; i++)
                {
                    var line = readStream.ReadLine();
                    if (line == null) break;
                    error.AppendLine(line);
                }
                return error.ToString();
            }
        }

        private static string GetResponse(HttpWebRequest request, out HttpStatusCode status)
        {
            HttpWebResponse httpResponse;
            try
            {
                httpResponse = (HttpWebResponse)request.GetResponse();
            }
            catch (WebException ex)
            {
                // Error statuses such as 404 still carry a response, so their body is read like a
                // success; without a response the exception is rethrown.
                httpResponse = ex.Response as HttpWebResponse;
                if (httpResponse == null) throw;
            }
            using (var response = httpResponse)
            {
                using (Stream receiveStream = response.GetResponseStream())
                {
                    using (var readStream =
                        new StreamReader(receiveStream, Encoding.UTF8))
                    {
                        status = response.StatusCode;
                        return ReadStream(status, readStream);
                    }
                }
            }
        }
        private string PostResponse(string url, string data, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            // The character count equals the byte count because ASCIIEncoding writes one byte per
            // character, replacing non-ASCII characters with '?'.
            request.ContentLength = data.Length;
            request.ContentType = "application/x-www-form-urlencoded";

            using (Stream writeStream = request.GetRequestStream())
            {
                var encoding = new ASCIIEncoding();
                var bytes = encoding.GetBytes(data);
                writeStream.Write(bytes, 0, bytes.Length);
                writeStream.Flush();
                writeStream.Close();
            }

            return GetResponse(request, out status);
        }

        public void ajax(object options)
        {
            this.options = options;
        }

        object options = null;

        void bg_worker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Checks for new options every 10 ms and never ends.
            while (true)
            {
                var pendingOptions = options;
                if (pendingOptions == null)
                {
                    Thread.Sleep(10);
                    continue;
                }
                options = null;
                var url = ((string)Get(pendingOptions, "url"));
                // A URL that does not start with "http" is treated as a path on a fixed base host.
                if (!url.StartsWith("http")) url = "http://api-host.example" + url;
                var method = ((string)Get(pendingOptions, "type"));
                // Stays 500 with empty text if the call throws a WebException, or if a non-GET
                // request has no string data. ajax_callback is still invoked in both cases.
                HttpStatusCode status = HttpStatusCode.InternalServerError;
                string text = string.Empty;

                try
                {
                    if ("GET" == method)
                    {
                        text = GetResponse(url, out status);
                    }
                    else
                    {
                        var data = Get(pendingOptions, "data");
                        var postData = data as string;
                        if (postData != null)
                            text = PostResponse(url, postData, out status);
                    }
                }
                catch (WebException)
                {
                    status = HttpStatusCode.InternalServerError;
                    text = string.Empty;
                }
                // Invoke blocks until the UI thread has run the callback, so the next request is
                // not read until the page has received this one.
                browser.Invoke(new MethodInvoker(delegate
                {
                    var document = browser.Document;
                    document.InvokeScript("ajax_callback", new object[] { (int)status, text });
                }));
            }
        }

        /// <summary>
        /// Reads a property by name through late binding, so it can read fields of a script object
        /// handed over through COM.
        /// </summary>
        private static object Get(object js_res, string field_name)
        {
            return js_res.GetType().InvokeMember(field_name,
                        BindingFlags.GetProperty, null,
                        js_res, new object[] { });
        }

        public CreditorAjaxHelper(WebBrowser browser, object options)
        {
            this.browser = browser;
            this.options = options;
            bg_worker = new BackgroundWorker();

            bg_worker.DoWork += new DoWorkEventHandler(bg_worker_DoWork);

            // The options passed to the constructor are picked up as the first request.
            bg_worker.RunWorkerAsync();
        }


    }
}
