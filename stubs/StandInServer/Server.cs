// Small replacement for the servers the viewer talks to, on 127.0.0.1 only:
//  - a WADO-URI server: "?requestType=WADO&...&objectUID=O&contentType=C" finds object O among the
//    files of the data folder (file named O, or O with an extension); image/jpeg gives that image
//    scaled to fit rows x columns at imageQuality, application/dicom the stored file as it is;
//  - the dictation SOAP service (XrDictateRemote), for the operations the recorder calls; closed
//    dictations are kept in dictate/ of the data folder, temporary files in dictate/tmp/;
//  - plain files of the data folder for any other path (reports, update files).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;

namespace StandInServer
{
    public class Server
    {
        private const string DictateNs = "http://tempuri.org/XRWebRemote/XRDictateRemote";
        private const string SoapNs = "http://schemas.xmlsoap.org/soap/envelope/";

        private readonly HttpListener _listener = new HttpListener();
        private readonly string _data;
        private readonly string _dictate;
        private readonly string _tmp;

        public Server(int port, string dataFolder)
        {
            _data = Path.GetFullPath(dataFolder);
            _dictate = Path.Combine(_data, "dictate");
            _tmp = Path.Combine(_dictate, "tmp");
            Directory.CreateDirectory(_tmp);
            _listener.Prefixes.Add(string.Format("http://127.0.0.1:{0}/", port));
        }

        public static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 8090;
            string data = args.Length > 1 ? args[1] : "data";
            new Server(port, data).Start();
            Console.WriteLine("stand-in server on http://127.0.0.1:{0}/, data folder {1}", port, Path.GetFullPath(data));
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>
        /// Answers requests one at a time on a background thread until Stop.
        /// </summary>
        public void Start()
        {
            _listener.Start();
            Thread thread = new Thread(Serve);
            thread.IsBackground = true;
            thread.Start();
        }

        public void Stop()
        {
            _listener.Close();
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); }
                catch (Exception) { return; }
                try
                {
                    Answer(context);
                }
                catch (Exception ex)
                {
                    Console.Error.WriteLine(ex);
                    Send(context.Response, 500, "text/plain", Encoding.UTF8.GetBytes(ex.Message));
                }
            }
        }

        private void Answer(HttpListenerContext context)
        {
            HttpListenerRequest request = context.Request;
            Console.WriteLine("{0} {1}", request.HttpMethod, request.RawUrl);
            if (string.Equals(request.QueryString["requestType"], "WADO", StringComparison.OrdinalIgnoreCase))
                Wado(context);
            else if (request.HttpMethod == "POST" && request.Headers["SOAPAction"] != null)
                Soap(context);
            else
                PlainFile(context);
        }

        private static void Send(HttpListenerResponse response, int status, string contentType, byte[] body)
        {
            response.StatusCode = status;
            response.ContentType = contentType;
            response.ContentLength64 = body.Length;
            response.OutputStream.Write(body, 0, body.Length);
            response.Close();
        }

        private static void NotFound(HttpListenerResponse response)
        {
            Send(response, 404, "text/plain", Encoding.UTF8.GetBytes("not found"));
        }

        private void PlainFile(HttpListenerContext context)
        {
            string relative = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart('/');
            string path = Path.GetFullPath(Path.Combine(_data, relative));
            if (!path.StartsWith(_data) || !File.Exists(path))
                NotFound(context.Response);
            else
                Send(context.Response, 200, "application/octet-stream", File.ReadAllBytes(path));
        }

        #region WADO

        private void Wado(HttpListenerContext context)
        {
            var query = context.Request.QueryString;
            string uid = query["objectUID"];
            string contentType = (query["contentType"] ?? string.Empty).ToLowerInvariant();
            // Only objectUID picks the file in this stub; studyUID and seriesUID, which WADO-URI
            // requires in every request, are neither read nor checked.
            List<string> files = string.IsNullOrEmpty(uid) ? new List<string>() : Directory
                .GetFiles(_data, "*", SearchOption.AllDirectories)
                .Where(f => Path.GetFileName(f) == uid || Path.GetFileNameWithoutExtension(f) == uid)
                .ToList();
            if (contentType == "application/dicom")
            {
                string dicom = files.FirstOrDefault(f => Path.GetFileName(f) == uid || f.EndsWith(".dcm", StringComparison.OrdinalIgnoreCase));
                if (dicom == null) NotFound(context.Response);
                else Send(context.Response, 200, "application/dicom", File.ReadAllBytes(dicom));
            }
            else if (contentType == "image/jpeg")
            {
                byte[] jpeg = null;
                foreach (string f in files)
                    if ((jpeg = Jpeg(f, ToInt(query["columns"]), ToInt(query["rows"]), ToInt(query["imageQuality"]))) != null)
                        break;
                if (jpeg == null) NotFound(context.Response);
                else Send(context.Response, 200, "image/jpeg", jpeg);
            }
            else
            {
                // A request without contentType gets 404 here, while WADO-URI then defaults to
                // image/jpeg for single-frame images.
                NotFound(context.Response);
            }
        }

        private static int ToInt(string value)
        {
            int i;
            return int.TryParse(value, out i) ? i : 0;
        }

        /// <summary>
        /// The image scaled to fit width x height (keeping its proportions; a size of 0 leaves that
        /// side free), as JPEG of the quality given; null when the file is no image.
        /// </summary>
        private static byte[] Jpeg(string file, int width, int height, int quality)
        {
            Image image;
            try { image = Image.FromStream(new MemoryStream(File.ReadAllBytes(file))); }
            catch (Exception) { return null; }
            using (image)
            {
                double scale = 1.0;
                if (width > 0) scale = Math.Min(scale, (double)width / image.Width);
                if (height > 0) scale = Math.Min(scale, (double)height / image.Height);
                int w = Math.Max(1, (int)Math.Round(image.Width * scale));
                int h = Math.Max(1, (int)Math.Round(image.Height * scale));
                using (Bitmap scaled = new Bitmap(w, h))
                using (MemoryStream stream = new MemoryStream())
                {
                    using (Graphics g = Graphics.FromImage(scaled))
                    {
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                        g.DrawImage(image, 0, 0, w, h);
                    }
                    ImageCodecInfo codec = ImageCodecInfo.GetImageEncoders().First(c => c.MimeType == "image/jpeg");
                    EncoderParameters parameters = new EncoderParameters(1);
                    parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)(quality > 0 ? Math.Min(quality, 100) : 75));
                    scaled.Save(stream, codec, parameters);
                    return stream.ToArray();
                }
            }
        }

        #endregion

        #region Dictation service

        /// <summary>
        /// Reads the operation and its values from the SOAP body and answers with the operation's
        /// result and its ByRef values, in the shape the proxy parses.
        /// </summary>
        private void Soap(HttpListenerContext context)
        {
            XmlDocument request = new XmlDocument();
            request.Load(context.Request.InputStream);
            XmlNamespaceManager ns = new XmlNamespaceManager(request.NameTable);
            ns.AddNamespace("soap", SoapNs);
            XmlElement operation = (XmlElement)request.SelectSingleNode("/soap:Envelope/soap:Body/*", ns);
            Dictionary<string, string> values = new Dictionary<string, string>();
            foreach (XmlNode node in operation.ChildNodes)
                if (node is XmlElement) values[node.LocalName] = node.InnerText;

            List<KeyValuePair<string, string>> results = new List<KeyValuePair<string, string>>();
            string result;
            try
            {
                result = Dictate(operation.LocalName, values, results);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(ex);
                SoapFault(context.Response, ex.Message);
                return;
            }

            XmlWriterSettings settings = new XmlWriterSettings { Encoding = new UTF8Encoding(false) };
            using (MemoryStream stream = new MemoryStream())
            {
                using (XmlWriter w = XmlWriter.Create(stream, settings))
                {
                    w.WriteStartElement("soap", "Envelope", SoapNs);
                    w.WriteStartElement("soap", "Body", SoapNs);
                    w.WriteStartElement(operation.LocalName + "Response", DictateNs);
                    w.WriteElementString(operation.LocalName + "Result", DictateNs, result);
                    foreach (KeyValuePair<string, string> value in results)
                        w.WriteElementString(value.Key, DictateNs, value.Value);
                    w.WriteEndDocument();
                }
                Send(context.Response, 200, "text/xml; charset=utf-8", stream.ToArray());
            }
        }

        private static void SoapFault(HttpListenerResponse response, string message)
        {
            string fault = string.Format("<soap:Envelope xmlns:soap=\"{0}\"><soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>{1}</faultstring></soap:Fault></soap:Body></soap:Envelope>",
                SoapNs, System.Security.SecurityElement.Escape(message));
            Send(response, 500, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(fault));
        }

        private string StoredAudio(Dictionary<string, string> v)
        {
            return Path.Combine(_dictate, string.Format("{0}_{1}_{2}.raw", int.Parse(v["patid"]), int.Parse(v["diaid"]), int.Parse(v["userid"])));
        }

        /// <summary>
        /// A temporary file of this server, by the name the client was given.
        /// </summary>
        private string TmpFile(string name)
        {
            return Path.Combine(_tmp, Path.GetFileName(name));
        }

        private static string Bool(bool value) { return value ? "true" : "false"; }

        private string Dictate(string operation, Dictionary<string, string> v, List<KeyValuePair<string, string>> byRef)
        {
            switch (operation)
            {
                case "HasDictate":
                    return Bool(File.Exists(StoredAudio(v)));

                case "GetDictateTmpFilename":
                    {
                        // The stored audio is copied to a temporary file that the client reads in
                        // chunks; the format comes back in the ByRef values.
                        string audio = StoredAudio(v);
                        string name = string.Empty;
                        string[] format = { "0", v["iSampleRate"], v["iBits"], v["iChannels"] };
                        if (File.Exists(audio))
                        {
                            name = Guid.NewGuid().ToString("N");
                            File.Copy(audio, TmpFile(name));
                            string[] meta = File.ReadAllText(Path.ChangeExtension(audio, ".txt")).Split(' ');
                            format = new[] { new FileInfo(audio).Length.ToString(), meta[0], meta[1], meta[2] };
                        }
                        byRef.Add(new KeyValuePair<string, string>("iSize", format[0]));
                        byRef.Add(new KeyValuePair<string, string>("iSampleRate", format[1]));
                        byRef.Add(new KeyValuePair<string, string>("iBits", format[2]));
                        byRef.Add(new KeyValuePair<string, string>("iChannels", format[3]));
                        return name;
                    }

                case "GetDictateReadTmpFile":
                    using (FileStream file = File.OpenRead(TmpFile(v["strFilename"])))
                    {
                        file.Position = Math.Min(long.Parse(v["iOffset"]), file.Length);
                        byte[] chunk = new byte[Math.Min(int.Parse(v["iCount"]), file.Length - file.Position)];
                        file.Read(chunk, 0, chunk.Length);
                        return Convert.ToBase64String(chunk);
                    }

                case "GetDictateCloseTmpFile":
                    File.Delete(TmpFile(v["strFilename"]));
                    return Bool(true);

                case "SetDictateTmpFileName":
                    {
                        string name = Guid.NewGuid().ToString("N");
                        File.WriteAllBytes(TmpFile(name), new byte[0]);
                        return name;
                    }

                case "SetDictateWriteTmpFile":
                    using (FileStream file = File.OpenWrite(TmpFile(v["strFilename"])))
                    {
                        byte[] chunk = Convert.FromBase64String(v["arrData"]);
                        file.Position = long.Parse(v["iOffset"]);
                        file.Write(chunk, 0, chunk.Length);
                        return Bool(true);
                    }

                case "SetDictateCloseTmpFile":
                    {
                        // The written audio becomes the dictation of patient, diagnosis and user,
                        // with its format and state beside it.
                        string audio = StoredAudio(v);
                        File.Copy(TmpFile(v["strFilename"]), audio, true);
                        File.Delete(TmpFile(v["strFilename"]));
                        File.WriteAllText(Path.ChangeExtension(audio, ".txt"),
                            string.Join(" ", v["iSampleRate"], v["iBits"], v["iChannels"], v["iState"]));
                        return Bool(true);
                    }
            }
            throw new InvalidOperationException("unknown operation " + operation);
        }

        #endregion
    }
}
