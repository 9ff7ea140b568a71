/*
 * Sends a diagnostic report to a configured web address as a multipart/form-data POST, then reads
 * the JSON reply and throws when that reply reports failure. The public Send(DiagnosticExtraInfo)
 * turns the report's fields into form values and its file paths into attachments. It passes them
 * to the private Send, which sets up the request, writes the body through
 * CreatePostFormDataForDiagnostic and then waits for the reply in CheckResponse.
 * URLToUploadDiagnostic and the serializer are static and shared by every call, and the address
 * must be set before sending.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Net;
using System.Collections.Specialized;
using log4net;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.Support
{
    public class DiagnosticAPI
    {
        /// <summary>
        /// Shape of the server's JSON reply. The lowercase field names match its "success" and
        /// "message" keys, and the false default means a reply without "success" counts as a
        /// failure.
        /// </summary>
        internal class DiagnosisAPIJson
        {
            public Boolean success = false;
            public String message = String.Empty;
        }

        /// <summary>
        /// One attachment: Name becomes the form field name, Type the part's Content-Type, and Path
        /// is the local file that is streamed and whose file name is sent as filename.
        /// </summary>
        internal class FileObject
        {
            public FileObject(String name, String type, String path)
            {
                this.Name = name;
                this.Type = type;
                this.Path = path;
            }
            private String _Name;
            public String Name
            {
                get { return _Name; }
                set { _Name = value; }
            }
            private String _Type;
            public String Type
            {
                get { return _Type; }
                set { _Type = value; }
            }
            private String _Path;
            public String Path
            {
                get { return _Path; }
                set { _Path = value; }
            }
        }

        static readonly ILog LOG = LogManager.GetLogger(typeof(DiagnosticAPI));

        /// <summary>
        /// Opening the request stream here means all headers must already be set by the caller.
        /// Each part is preceded by Separator, which is "\r\n--boundary\r\n", so its leading CRLF
        /// also ends the previous part's content. Disposing the stream completes the body.
        /// </summary>
        private static void CreatePostFormDataForDiagnostic(HttpWebRequest httpWebRequest, IList<FileObject> Files, NameValueCollection FormValues, Byte[] Separator)
        {
            using (Stream requestStream = httpWebRequest.GetRequestStream())
            {
                //
                // Write the values
                //
                String formdataTemplate = "Content-Disposition: form-data; name=\"{0}\"\r\n\r\n{1}";
                // For a key added more than once, the NameValueCollection indexer returns all its
                // values joined by commas, so they travel as one part; a null value formats as an
                // empty string.
                foreach (string key in FormValues.Keys)
                {
                    requestStream.Write(Separator, 0, Separator.Length);
                    String formitem = String.Format(formdataTemplate, key, FormValues[key]);
                    Byte[] formitembytes = Encoding.UTF8.GetBytes(formitem);
                    requestStream.Write(formitembytes, 0, formitembytes.Length);
                }
                //
                // Write the files
                //
                // Reused for every file, so each attachment is copied in 16 KB chunks rather than
                // read whole.
                Byte[] buffer = new Byte[16384];
                foreach (FileObject file in Files)
                {
                    requestStream.Write(Separator, 0, Separator.Length);
                    String header = String.Format("Content-Disposition: form-data; name=\"{0}\"; filename=\"{1}\"\r\nContent-Type: {2}\r\n\r\n",
                                                    file.Name,
                                                    Path.GetFileName(file.Path),
                                                    file.Type
                        );
                    Byte[] headerbytes = Encoding.UTF8.GetBytes(header);
                    requestStream.Write(headerbytes, 0, headerbytes.Length);
                    // If a file is missing or unreadable, the exception propagates out of Send
                    // with the body only partly written, and no reply is read.
                    using (FileStream fileStream = new FileStream(file.Path, FileMode.Open, FileAccess.Read))
                    {
                        Int32 bytesRead = 0;
                        while ((bytesRead = fileStream.Read(buffer, 0, buffer.Length)) != 0)
                        {
                            requestStream.Write(buffer, 0, bytesRead);
                        }
                    }
                }
                // Writing the separator without its trailing CRLF and then appending "--\r\n"
                // yields "\r\n--boundary--\r\n", the closing delimiter of the multipart body.
                requestStream.Write(Separator, 0, Separator.Length - 2);
                Byte[] closing = Encoding.ASCII.GetBytes("--\r\n");
                requestStream.Write(closing, 0, closing.Length);
            }
        }

        /// <summary>
        /// GetResponse throws WebException on an error status before any JSON is read. Otherwise a
        /// null result or success=false throws, with the server's message as the exception text.
        /// Either way the catch logs the error and rethrows with the stack intact.
        /// </summary>
        private static void CheckResponse(HttpWebRequest httpWebRequest)
        {
            try
            {
                using (WebResponse response = httpWebRequest.GetResponse())
                {
                    using (Stream stream = response.GetResponseStream())
                    {
                        using (StreamReader sr = new StreamReader(stream))
                        {
                            String r = sr.ReadToEnd();
                            LOG.Debug("Ответ сервиса на добавление диагностики:" + r);
                            DiagnosisAPIJson result = serializer.Deserialize<DiagnosisAPIJson>(r);
                            if (result == null)
                            {
                                throw new Exception("Не удалось получить ответ от сервера");
                            }
                            // если не удачная попытка выбрасываем исклчюение
                            if (!result.success)
                            {
                                throw new Exception(result.message);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                LOG.Debug(e);
                throw;
            }
        }

        private static void Send(String Url, IList<FileObject> Files, NameValueCollection FormValues)
        {
            // The boundary is the current tick count in hex after a run of dashes, so it changes
            // from call to call.
            String formDataBoundary = "---------------------------" + DateTime.Now.Ticks.ToString("x");
            Byte[] addtionalBoundaryBytes = System.Text.Encoding.ASCII.GetBytes("\r\n--" + formDataBoundary + "\r\n");
            HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(Url);
            httpWebRequest.ContentType = "multipart/form-data; boundary=" + formDataBoundary;
            httpWebRequest.Method = "POST";
            httpWebRequest.KeepAlive = true;
            // With Expect100Continue off, the body is sent straight away instead of waiting for a
            // 100 Continue reply. DefaultCredentials supplies the running process's credentials if
            // the server asks for authentication.
            httpWebRequest.ServicePoint.Expect100Continue = false;
            httpWebRequest.Credentials = System.Net.CredentialCache.DefaultCredentials;

            CreatePostFormDataForDiagnostic(httpWebRequest, Files, FormValues, addtionalBoundaryBytes);
            CheckResponse(httpWebRequest);
        }

        /// <summary>
        /// Static and shared by every sender. It starts empty, and WebRequest.Create rejects an
        /// empty address, so it must be assigned before Send.
        /// </summary>
        public static String URLToUploadDiagnostic { get { return m_URLToUploadDiagnostic; } set { m_URLToUploadDiagnostic = value; } }

        /// <summary>
        /// The seven base fields are always posted, as empty values when null. module and extrainfo
        /// are added only when non-empty.
        /// </summary>
        public static void Send(DiagnosticExtraInfo info)
        {
            NameValueCollection sendInfo = new NameValueCollection();

            sendInfo.Add("names", info.User);
            sendInfo.Add("product", info.Product);
            sendInfo.Add("product_version", info.ProductVersion);
            sendInfo.Add("contract_number", info.ContractNumber);
            sendInfo.Add("exception_class_name", info.Exception_ClassName);
            sendInfo.Add("stack_trace", info.Exception_StackTrace);
            sendInfo.Add("message", info.Exception_Message);
            if (!String.IsNullOrEmpty(info.Module))
            {
                sendInfo.Add("module", info.Module);
            }
            if (!String.IsNullOrEmpty(info.ExtraInfo))
            {
                sendInfo.Add("extrainfo", info.ExtraInfo);
            }

            IList<FileObject> files = new List<FileObject>();
            // Each path becomes a part named after the file without its extension; for example
            // "C:\logs\app.log" gives field "app", filename "app.log" and type
            // application/octet-stream. Two files with the same base name share a field name.
            foreach (String filePath in info.Files)
            {
                files.Add(new FileObject(Path.GetFileNameWithoutExtension(filePath), "application/octet-stream", filePath));
            }

            Send(m_URLToUploadDiagnostic, files, sendInfo);
        }

        /// <summary>
        /// One serializer instance is shared by all calls to CheckResponse.
        /// </summary>
        private static JavaScriptSerializer serializer = new JavaScriptSerializer();
        private static String m_URLToUploadDiagnostic = String.Empty;
    }
}
