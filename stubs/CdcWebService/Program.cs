// Stand-in for the CTI Data Connector web services that 031_PartnerGateway polls: the "Switch" service (GtAdU gives a
// participant's CtiWebService URL) and the CtiWebService (ReadSettings, ReadCommands, UpdateStatus), answering JSONP
// temp(...) as they do. It keeps, per participant, the commands the CRM queued and the last status sent. The CRM side is
// two plain calls: /Crm/Command?participantId=..&Perform=<CdcEnums.Command number>&Number=..&CallId=.. queues a
// command, /Crm/Status?participantId=.. returns the last UpdateStatus object.
// Start: mono CdcWebService.exe [port]   (listens on 127.0.0.1, port 21710 by default)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Web;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace CdcWebService
{
    public class Service
    {
        private readonly HttpListener listener = new HttpListener();
        private readonly Dictionary<string, List<JObject>> commands = new Dictionary<string, List<JObject>>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, string> status = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private int nextCommandId = 1;

        public Service(int port)
        {
            Port = port;
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        }

        public int Port { get; }

        /// <summary>How long a queued command is handed out before it is dropped.</summary>
        public TimeSpan CommandLifetime { get; set; } = TimeSpan.FromSeconds(10);

        public static void Main(string[] args)
        {
            var service = new Service(args.Length > 0 ? int.Parse(args[0]) : 21710);
            service.Start();
            Console.WriteLine($"CDC web services stand-in on http://127.0.0.1:{service.Port}/ (Switch/Switch.asmx, CtiWebService/CtiWebService.asmx)");
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
        }

        public void Start()
        {
            listener.Start();
            listener.BeginGetContext(OnRequest, null);
        }

        public void Stop()
        {
            listener.Close();
        }

        private void OnRequest(IAsyncResult ar)
        {
            HttpListenerContext context;
            try
            {
                context = listener.EndGetContext(ar);
                listener.BeginGetContext(OnRequest, null);
            }
            catch (Exception)
            {
                return;
            }
            string answer;
            try
            {
                // Only the last path segment picks the method, so each method answers under any
                // path, unlike ASP.NET .asmx services, which dispatch by the service file that was
                // requested.
                answer = Answer(context.Request.Url.AbsolutePath.Split('/').Last(), context.Request.QueryString);
            }
            catch (Exception ex)
            {
                answer = "temp(" + JsonConvert.SerializeObject(new { result = false, error = ex.Message }) + ");";
            }
            byte[] bytes = Encoding.UTF8.GetBytes(answer);
            context.Response.ContentType = "application/javascript";
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        private string Answer(string command, System.Collections.Specialized.NameValueCollection query)
        {
            string participant = query["participantId"] ?? "";
            lock (commands)
            {
                switch (command.ToUpperInvariant())
                {
                    case "GTADU":
                        return JsonConvert.SerializeObject($"http://127.0.0.1:{Port}/CtiWebService/CtiWebService.asmx");
                    case "READSETTINGS":
                        return Jsonp(new[]
                        {
                            new { Key = "servertimestamp", Value = DateTime.UtcNow.ToString("o") },
                            new { Key = "/reqExpertSettings/reqTAPILINKWSPollInterval", Value = "1000" },
                        });
                    case "READCOMMANDS":
                        List<JObject> queued = Queue(participant);
                        queued.RemoveAll(c => DateTime.UtcNow - (DateTime)c["LocalCreated"] > CommandLifetime);
                        return Jsonp(queued.Select(c => { var o = (JObject)c.DeepClone(); o.Remove("LocalCreated"); return o; }));
                    case "UPDATESTATUS":
                        status[participant] = query["obj"];
                        return Jsonp(new { result = true });
                    case "COMMAND":
                        var cmd = new JObject
                        {
                            ["CommandId"] = nextCommandId++,
                            ["Perform"] = int.Parse(query["Perform"]),
                            ["CallId"] = query["CallId"] ?? "",
                            ["Number"] = query["Number"] ?? "",
                            ["ObjectId"] = query["ObjectId"],
                            ["Created"] = DateTime.UtcNow.ToString("o"),
                            ["LocalCreated"] = DateTime.UtcNow,
                        };
                        Queue(participant).Add(cmd);
                        return Jsonp(new { result = true, CommandId = (int)cmd["CommandId"] });
                    case "STATUS":
                        return status.TryGetValue(participant, out string last) ? last : "null";
                    default:
                        throw new InvalidOperationException("Unknown method " + command);
                }
            }
        }

        private List<JObject> Queue(string participant)
        {
            if (!commands.TryGetValue(participant, out List<JObject> queue)) commands[participant] = queue = new List<JObject>();
            return queue;
        }

        private static string Jsonp(object value)
        {
            return "temp(" + JsonConvert.SerializeObject(value) + ");";
        }
    }
}
