/*
 * Stand-in, not the real hosts: it plays the servers the utility talks to, for runs and tests on
 * this machine. On 127.0.0.1 it serves the main, private, access and deploy SOAP web services
 * (RPC style, one string of XML per reply) and the file host behind their URLs (GET with
 * Content-Length and Range). Every reply is computed from the request and the files in
 * stubs/data; SubmitException and SubmitDownload are recorded in stubs/records.log.
 *   mono Stubs.exe [port]                        serve until stopped (port 8950 by default)
 *   mono Stubs.exe layout <folder> <version>     lay out a stand-in game install and the
 *                                                registry values where the program finds it
 * Copied into that install as the game's executable or the anti-cheat updater, it only records
 * that it was started, in started.log beside itself.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using Microsoft.Win32;

static class StubServer
{
    static readonly string ExePath = Assembly.GetEntryAssembly().Location;
    static readonly string DataDir = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(ExePath), "..", "..", "..", "data"));
    static readonly object RecordLock = new object();

    static int Main(string[] args)
    {
        string name = Path.GetFileNameWithoutExtension(ExePath);
        if (!name.Equals("Stubs", StringComparison.OrdinalIgnoreCase))
        {
            File.AppendAllText(Path.Combine(Path.GetDirectoryName(ExePath), "started.log"), name + " " + string.Join(" ", args) + Environment.NewLine);
            return 0;
        }
        if (args.Length == 3 && args[0] == "layout")
        {
            Layout(args[1], args[2]);
            return 0;
        }

        HttpListener listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + (args.Length > 0 ? args[0] : "8950") + "/");
        listener.Start();
        Console.WriteLine("Stand-ins listening on " + listener.Prefixes.First());
        while (true)
        {
            HttpListenerContext context = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Handle(context));
        }
    }

    static void Handle(HttpListenerContext context)
    {
        HttpListenerResponse response = context.Response;
        try
        {
            string path = context.Request.Url.AbsolutePath;
            if (path.StartsWith("/files/"))
            {
                ServeFile(context, Uri.UnescapeDataString(path.Substring(7)));
                return;
            }
            string service = path.Trim('/');
            if (service == "private" && !Authorized(context.Request))
            {
                response.StatusCode = 401;
                response.AddHeader("WWW-Authenticate", "Basic realm=\"private\"");
                response.Close();
                return;
            }
            XElement call = XDocument.Load(context.Request.InputStream).Descendants().First(e => e.Name.LocalName == "Body").Elements().First();
            Dictionary<string, string> parameters = call.Elements().ToDictionary(e => e.Name.LocalName, e => e.Value);
            object result = Call(service, call.Name.LocalName, parameters, "http://" + context.Request.Url.Authority);
            WriteEnvelope(response, 200, new XElement(call.Name.Namespace + (call.Name.LocalName + "Response"), result == null ? null :
                new XElement("return", new XAttribute(Xsi + "type", result is int ? "xsd:int" : "xsd:string"), result)));
        }
        catch (Exception ex)
        {
            WriteEnvelope(response, 500, new XElement(Soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", ex.Message)));
        }
    }

    static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
    static readonly XNamespace Xsi = "http://www.w3.org/2001/XMLSchema-instance";

    static void WriteEnvelope(HttpListenerResponse response, int status, XElement body)
    {
        XElement envelope = new XElement(Soap + "Envelope",
            new XAttribute(XNamespace.Xmlns + "soap", Soap), new XAttribute(XNamespace.Xmlns + "xsi", Xsi),
            new XAttribute(XNamespace.Xmlns + "xsd", "http://www.w3.org/2001/XMLSchema"),
            new XElement(Soap + "Body", body));
        byte[] bytes = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?>" + envelope.ToString(SaveOptions.DisableFormatting));
        response.StatusCode = status;
        response.ContentType = "text/xml; charset=utf-8";
        response.ContentLength64 = bytes.Length;
        response.OutputStream.Write(bytes, 0, bytes.Length);
        response.Close();
    }

    static object Call(string service, string operation, Dictionary<string, string> p, string host)
    {
        switch (service + "/" + operation)
        {
            case "main/GetAmericasArmyNews": return Data("news.xml").ToString();
            case "main/GetNetworkStatus": return Data("network.xml").ToString();
            case "main/GetPunkBusterKicks": return Data("kicks.xml").ToString();
            case "main/GetLatestGameVersion":
                return new XElement("latestVersion", Versions().Where(v => v.Attribute("latest") != null)
                    .Select(v => new XElement("game", new XElement("version", v.Value)))).ToString();
            case "main/GetSupportedGameVersions":
                return new XElement("supportedVersions", Versions().Where(v => (string)v.Attribute("supported") == "true")
                    .Select(v => new XElement("version", new XElement("gameVersions", v.Value)))).ToString();
            case "main/GetBasicServerList":
                XElement list = new XElement("servers", Data("servers.xml").Elements("server").Where(s => (string)s.Attribute("version") == p["version"]));
                list.Descendants("players").Concat(list.Descendants("settings")).ToList().ForEach(e => e.Remove());
                return list.ToString();
            case "main/QueryServerPlayerData": return Query(p["host"], "players");
            case "main/QueryServerServerData": return Query(p["host"], "settings");
            case "private/Login":
                XElement user = User(p["username"]);
                return user != null && (string)user.Attribute("password") == p["password"] ? (int)user.Attribute("id") : 0;
            case "private/RetrieveEntropy": return (string)User(p["username"]).Attribute("entropy");
            case "private/SubmitException": return Record("exception", p["userID"], p["subject"], p["exception"]);
            case "private/SubmitDownload": return Record("download", p["hash"], p["size"], p["version"]);
            case "private/GetNews": return Data("aaupnews.xml").ToString();
            case "private/GetDownloads":
                return new XElement("downloads", Data("downloads.xml").Elements("download").Select(d => new XElement("download",
                    d.Element("name"), new XElement("size", new FileInfo(FilePath((string)d.Element("file"))).Length),
                    d.Element("description"), d.Element("version"), new XElement("url", host + "/files/" + (string)d.Element("file"))))).ToString();
            case "private/GetGameFiles":
                string root = FilePath("game/" + p["version"]);
                return new XElement("gameFiles", Directory.GetFiles(root, "*", SearchOption.AllDirectories).OrderBy(f => f).Select(f =>
                {
                    string relative = f.Substring(root.Length).Replace(Path.DirectorySeparatorChar, '/');
                    return new XElement("file", new XElement("name", Path.GetFileName(f)), new XElement("location", relative.Replace('/', '\\')),
                        new XElement("url", host + "/files/game/" + p["version"] + relative), new XElement("md5", Md5(f)));
                }).Append(new XElement("file", new XElement("name", "armyops.exe"), new XElement("location", @"\System\armyops.exe"),
                    new XElement("url", host + "/files/armyops.exe"), new XElement("md5", Md5(ExePath))))).ToString();
            case "access/GetU": return (string)Data("access.xml").Attribute("user");
            case "access/GetP": return (string)Data("access.xml").Attribute("password");
            case "deploy/GetUpdateInfo":
                string folder = "updates/" + p["applicationID"] + "/x" + p["architecture"];
                return new XElement("updates", Directory.GetFiles(FilePath(folder)).Select(f => new XElement("update",
                    new XElement("version", Path.GetFileNameWithoutExtension(f)), new XElement("link", host + "/files/" + folder + "/" + Path.GetFileName(f))))).ToString();
        }
        throw new ArgumentException("Unknown operation " + service + "/" + operation);
    }

    static XElement Data(string file)
    {
        return XElement.Load(Path.Combine(DataDir, file));
    }

    static IEnumerable<XElement> Versions()
    {
        return Data("versions.xml").Elements("version");
    }

    static XElement User(string name)
    {
        return Data("users.xml").Elements("user").FirstOrDefault(u => (string)u.Attribute("name") == name);
    }

    static string FilePath(string relative)
    {
        return Path.Combine(DataDir, "files", relative.Replace('/', Path.DirectorySeparatorChar));
    }

    static string Query(string host, string part)
    {
        XElement server = Data("servers.xml").Elements("server").Single(s => (string)s.Element("host") == host);
        return new XElement("serverQuery", new XElement("server", new XAttribute("host", host), server.Element(part))).ToString();
    }

    static string Record(params string[] values)
    {
        lock (RecordLock)
        {
            File.AppendAllText(Path.Combine(DataDir, "..", "records.log"), string.Join("\t", values) + Environment.NewLine);
        }
        return null;
    }

    static string Md5(string file)
    {
        using (MD5 md5 = MD5.Create())
        {
            return BitConverter.ToString(md5.ComputeHash(File.ReadAllBytes(file))).Replace("-", "").ToLower();
        }
    }

    static bool Authorized(HttpListenerRequest request)
    {
        string header = request.Headers["Authorization"];
        XElement access = Data("access.xml");
        return header == "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes((string)access.Attribute("user") + ":" + (string)access.Attribute("password")));
    }

    static void ServeFile(HttpListenerContext context, string relative)
    {
        HttpListenerResponse response = context.Response;
        string file = relative == "armyops.exe" ? ExePath : FilePath(relative);
        if (relative.Contains("..") || !File.Exists(file))
        {
            response.StatusCode = 404;
            response.Close();
            return;
        }
        byte[] bytes = File.ReadAllBytes(file);
        long start = 0;
        string range = context.Request.Headers["Range"];
        if (range != null && range.StartsWith("bytes="))
        {
            // Only the first number of the Range header is read: bytes=100-199 on a 1000-byte file
            // gets a 206 with bytes 100 to 999, where an HTTP server following the Range standard
            // would send 100 to 199; a suffix range such as bytes=-500 makes long.Parse throw.
            start = long.Parse(range.Substring(6).Split('-')[0]);
            if (start >= bytes.Length)
            {
                response.StatusCode = 416;
                response.Close();
                return;
            }
            response.StatusCode = 206;
            response.AddHeader("Content-Range", "bytes " + start + "-" + (bytes.Length - 1) + "/" + bytes.Length);
        }
        response.ContentLength64 = bytes.Length - start;
        response.OutputStream.Write(bytes, (int)start, (int)(bytes.Length - start));
        response.Close();
    }

    /// <summary>
    /// The version's files, the game's log and the two executables in the folder, and the game's
    /// registry key (the one the program reads) pointing at it.
    /// </summary>
    static void Layout(string folder, string version)
    {
        string root = FilePath("game/" + version);
        foreach (string file in Directory.GetFiles(root, "*", SearchOption.AllDirectories).Concat(Directory.GetFiles(Path.Combine(DataDir, "install"), "*", SearchOption.AllDirectories)))
        {
            string target = Path.Combine(folder, file.StartsWith(root) ? file.Substring(root.Length + 1) : file.Substring(Path.Combine(DataDir, "install").Length + 1));
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            File.Copy(file, target, true);
        }
        Directory.CreateDirectory(Path.Combine(folder, "pbsetup"));
        File.Copy(ExePath, Path.Combine(folder, "System", "armyops.exe"), true);
        File.Copy(ExePath, Path.Combine(folder, "pbsetup", "pbsetup.exe"), true);

        RegistryKey key = Registry.LocalMachine.CreateSubKey(Environment.Is64BitOperatingSystem
            ? @"SOFTWARE\Wow6432Node\US Army\America's Army\Operations" : @"SOFTWARE\US Army\America's Army\Operations");
        key.SetValue("Version", version);
        key.SetValue("Folder", Path.GetFullPath(folder));
        key.Close();
    }
}
