// Stand-in: not the real BrivoRixRemoteConnection or CustomerService web services. A plain HttpListener SOAP
// service that runs each procedure by its name's convention against an in-memory table store (Procedures.cs);
// none of the real database's stored procedure logic is here. Usage: BrivoRixRemoteConnection.exe [PORT] [FEEDBACKFOLDER]
using System;
using System.Data;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace BrivoRixRemoteConnection
{
    public static class Program
    {
        const string Tempuri = "http://tempuri.org/";
        const string SoapNs = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly Procedures procedures = new Procedures();
        static string feedbackFolder;
        static int feedbackCount;

        public static int Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 4755;
            feedbackFolder = Path.GetFullPath(args.Length > 1 ? args[1] : "feedback");
            Directory.CreateDirectory(feedbackFolder);

            var listener = new HttpListener();
            listener.Prefixes.Add("http://localhost:" + port + "/");
            listener.Start();
            Console.WriteLine("listening on http://localhost:{0}/, feedback stored in {1}", port, feedbackFolder);
            Console.Out.Flush();
            while (true)
            {
                HttpListenerContext context = listener.GetContext();
                try { Handle(context); }
                catch (Exception ex) { Console.WriteLine("error: " + ex.Message); }
                Console.Out.Flush();
            }
        }

        static void Handle(HttpListenerContext context)
        {
            var request = new XmlDocument();
            using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                request.LoadXml(reader.ReadToEnd());
            var ns = new XmlNamespaceManager(request.NameTable);
            ns.AddNamespace("soap", SoapNs);
            XmlElement call = (XmlElement)request.SelectSingleNode("/soap:Envelope/soap:Body/*", ns);
            string method = call.LocalName;
            string procedure = method;
            try
            {
                switch (method)
                {
                    case "UseCompression":
                        Respond(context, method, w => w.WriteElementString("UseCompressionResult", Tempuri, "false"));
                        break;
                    case "ExecuteUnCompressedDataSet":
                    case "ExecuteUnCompressedScalar":
                    case "ExecuteUnCompressedXML":
                        string command = Child(call, "pstrXML");
                        procedure = Procedures.ProcedureName(command);
                        Result result = procedures.Run(command);
                        if (method.EndsWith("DataSet"))
                            Respond(context, method, w => new XmlSerializer(typeof(DataSet), new XmlRootAttribute(method + "Result") { Namespace = Tempuri }).Serialize(w, result.Tables));
                        else if (method.EndsWith("Scalar"))
                            Respond(context, method, w => { if (result.Scalar != null) new XmlSerializer(typeof(object), new XmlRootAttribute(method + "Result") { Namespace = Tempuri }).Serialize(w, result.Scalar); });   // no value: no element
                        else
                            Respond(context, method, w => w.WriteElementString(method + "Result", Tempuri, result.Xml));
                        break;
                    case "SendFeedback":
                        StoreFeedback(call);
                        Respond(context, method, w => { });
                        break;
                    default:
                        throw new ProcedureException(method, "unknown method", "The stand-in does not answer " + method + " (UseCompression is false).");
                }
            }
            catch (Exception ex)
            {
                var pex = ex as ProcedureException;
                string fault = string.Join("¦", "BrivoRixRemoteConnection", procedure,
                    pex != null ? pex.Detail : ex.GetType().Name, ex.Message);
                if (procedure == method) Console.WriteLine("{0} -> fault: {1}", method, fault);
                Write(context, 500, w =>
                {
                    w.WriteStartElement("soap", "Fault", SoapNs);
                    w.WriteElementString("faultcode", "soap:Server");
                    w.WriteElementString("faultstring", fault);
                    w.WriteElementString("detail", "");
                    w.WriteEndElement();
                });
            }
        }

        static string Child(XmlElement call, string name)
        {
            foreach (XmlNode node in call.ChildNodes)
                if (node.LocalName == name) return node.InnerText;
            return "";
        }

        /// <summary>Stores the message as NNNN.txt and its attachment as NNNN-FILENAME in the feedback folder.</summary>
        static void StoreFeedback(XmlElement call)
        {
            string number = (++feedbackCount).ToString("0000");
            var text = new StringBuilder();
            foreach (string name in new[] { "name", "company", "reason", "clientVersion", "serverVersion", "comments", "systemModule", "systemObject", "fileName" })
                text.AppendLine(name + ": " + Child(call, name));
            File.WriteAllText(Path.Combine(feedbackFolder, number + ".txt"), text.ToString());
            byte[] attachment = Convert.FromBase64String(Child(call, "attachmentBase64"));
            if (attachment.Length > 0)
                File.WriteAllBytes(Path.Combine(feedbackFolder, number + "-" + Path.GetFileName(Child(call, "fileName"))), attachment);
            Console.WriteLine("SendFeedback({0}, {1}) -> stored {2}.txt, attachment {3} bytes", Child(call, "name"), Child(call, "company"), number, attachment.Length);
        }

        static void Respond(HttpListenerContext context, string method, Action<XmlWriter> result)
        {
            Write(context, 200, w =>
            {
                w.WriteStartElement(method + "Response", Tempuri);
                result(w);
                w.WriteEndElement();
            });
        }

        static void Write(HttpListenerContext context, int status, Action<XmlWriter> body)
        {
            var stream = new MemoryStream();
            using (XmlWriter w = XmlWriter.Create(stream, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
            {
                w.WriteStartDocument();
                w.WriteStartElement("soap", "Envelope", SoapNs);
                w.WriteAttributeString("xmlns", "xsi", null, "http://www.w3.org/2001/XMLSchema-instance");
                w.WriteAttributeString("xmlns", "xsd", null, "http://www.w3.org/2001/XMLSchema");
                w.WriteStartElement("soap", "Body", SoapNs);
                body(w);
                w.WriteEndElement();
                w.WriteEndElement();
            }
            context.Response.StatusCode = status;
            context.Response.ContentType = "text/xml; charset=utf-8";
            byte[] bytes = stream.ToArray();
            context.Response.ContentLength64 = bytes.Length;
            Console.Out.Flush();   // the call's log line goes out before its answer
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.OutputStream.Close();
        }
    }
}
