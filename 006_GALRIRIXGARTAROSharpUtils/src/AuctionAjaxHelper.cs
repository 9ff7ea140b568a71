/*
 * Runs HTTP requests described by option objects on a background thread and hands each result back
 * to the page in a WebBrowser. The constructor stores the first options object and starts a worker
 * that polls the shared _request field every 10 ms. ajax(object) only replaces that field, so of
 * several calls made before the worker wakes, only the last is sent. For each request the worker
 * reads url, type and data by name, sends a GET or a form-encoded POST, then calls the page's
 * ajax_callback with the status code and body on the browser's UI thread.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;
using System.Net;

using System.Reflection;

namespace GALRIRIX.GARTARO.SharpUtils
{
    public interface IExternalAjaxHelper {
        void ajax(object options);
    }

    public interface IExternalCreditorAjaxHelper {
        void ajax(object options);
    }

    [ComVisible(true)]
    public class AuctionAjaxHelper : IExternalAjaxHelper
    {
        private WebBrowser _browser;

        /// <summary>
        /// Pending options object shared by the caller and the worker; null means there is nothing
        /// to send.
        /// </summary>
        private object _request;
        private BackgroundWorker _worker;

        public AuctionAjaxHelper(WebBrowser browser, object options)
        {
            this._browser = browser;
            this._request = options;

            this._worker = new BackgroundWorker();
            this._worker.DoWork += new DoWorkEventHandler(this.ajax_DoWork);
            this._worker.RunWorkerAsync();
        }

        public void ajax(object options)
        {
            this._request = options;
        }

        private string ajax(string url, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            return ajax(request, out status);
        }

        private static string ajax(HttpStatusCode status, StreamReader readStream)
        {
            if (HttpStatusCode.OK == status) {
                return readStream.ReadToEnd();
            }
            else {
                StringBuilder res = new StringBuilder();
                for (int i = 0; i < 100; i++) {
                    string line = readStream.ReadLine();
                    if (null == line) {
                        break;
                    }

                    res.AppendLine(line);
                }
                return res.ToString();
            }
        }

        private static string ajax(HttpWebRequest request, out HttpStatusCode status)
        {
            HttpWebResponse error_response;
            // GetResponse throws for error statuses such as 404 or 500; the response carried on
            // the exception is used instead, so the error code and body still reach the page.
            try {
                error_response = (HttpWebResponse)request.GetResponse();
            }
            catch (WebException ex) {
                error_response = ex.Response as HttpWebResponse;
                if (null == error_response) {
                    // With no response (DNS failure, timeout) the exception goes back to the
                    // worker loop, which reports status 500.
                    throw;
                }
            }
            using (HttpWebResponse response = error_response) {
                using (Stream dataStream = response.GetResponseStream()) {
                    using (StreamReader readStream = new StreamReader(dataStream, Encoding.UTF8)) {
                        status = response.StatusCode;
                        return ajax(status, readStream);
                    }
                }
            }
        }

        private string ajax(string url, string data, out HttpStatusCode status)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = "POST";
            // ASCIIEncoding writes one byte per character, so the byte count matches data.Length.
            request.ContentLength = data.Length;
            request.ContentType = "application/x-www-form-urlencoded";
            using (Stream stream = request.GetRequestStream()) {
                ASCIIEncoding ascii_encoding = new ASCIIEncoding();
                byte[] bytes = ascii_encoding.GetBytes(data);
                stream.Write(bytes, 0, bytes.Length);
                stream.Flush();
                stream.Close();
            }
            return ajax(request, out status);
        }

        private void ajax_DoWork(object sender, DoWorkEventArgs e)
        {
            while (true) {
                object options = this._request;
                if (null == options) {
                    System.Threading.Thread.Sleep(10);
                    continue;
                }

                // Cleared before sending, so a call to ajax(object) during this request is kept
                // for the next pass of the loop.
                this._request = null;

                string url = (string)AuctionAjaxHelper.getMember(options, "url");
                // Relative URLs get a fixed host prepended, so "/lots" becomes that host followed
                // by "/lots".
                if (!url.StartsWith("http")) {
                    url = "http://backend.example"+url;
                }

                string type = (string)AuctionAjaxHelper.getMember(options, "type");

                // These defaults are reported when nothing is sent: a type other than GET whose
                // data is not a string leaves status 500 and an empty body.
                HttpStatusCode status = HttpStatusCode.InternalServerError;
                string result = string.Empty;
                try {
                    if ("GET" == type) {
                        result = this.ajax(url, out status);
                    }
                    else {
                        Object data = AuctionAjaxHelper.getMember(options, "data");
                        string data_str = data as string;
                        if (null != data_str) {
                            result = this.ajax(url, data_str, out status);
                        }
                    }
                }
                catch (WebException) {
                    status = HttpStatusCode.InternalServerError;
                    result = string.Empty;
                }

                // Invoke blocks the worker until the script call returns, so the next request
                // starts only after the page has received the previous result.
                this._browser.Invoke(new MethodInvoker(delegate
                {
                    HtmlDocument doc = this._browser.Document;
                    doc.InvokeScript("ajax_callback", new object[] { (int)status, result });
                }));
            }
        }

        private static object getMember(object js_res, string field_name)
        {
            // Reads a property by name through late binding, so any object exposing that property
            // works, including COM objects.
            return js_res.GetType().InvokeMember(field_name, BindingFlags.GetProperty, null, js_res, new object[] { });
        }
    }
}
