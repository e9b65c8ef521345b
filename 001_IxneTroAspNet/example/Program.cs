using System;
using System.IO;
using System.Text;
using System.Web.Hosting;
using IxneTro.AspNet;

namespace IxneTro.AspNet.Example
{
    /// <summary>
    /// Does the native web server's part for IxneTro.AspNet: hosts the folder site/ and serves one
    /// request taken from the command line.
    /// Usage: AspNetHost GET|POST|PROCESS path[?query] [form body]
    /// PROCESS runs Site.Process(page, query) and prints the text it returns.
    /// </summary>
    public static class Host
    {
        public static int Main(string[] args)
        {
            if (args.Length < 2) {
                Console.Error.WriteLine("usage: AspNetHost GET|POST|PROCESS path[?query] [form body]");
                return 2;
            }
            Site site = CreateSite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site"));
            if (args[0] == "PROCESS") {
                string[] url = args[1].TrimStart('/').Split(new char[] { '?' }, 2);
                Console.WriteLine(site.Process(url[0], url.Length > 1 ? url[1] : ""));
                return 0;
            }
            Callback callback = Request(site, args[0], args[1], args.Length > 2 ? args[2] : null);
            Console.WriteLine(callback.Status);
            Console.Write(callback.Headers);
            Console.WriteLine();
            Console.WriteLine(callback.BodyText);
            return 0;
        }

        /// <summary>
        /// Creates the Site in an ASP.NET application domain for the folder, whose bin holds this library.
        /// </summary>
        public static Site CreateSite(string dir)
        {
            Site site = (Site)ApplicationHost.CreateApplicationHost(typeof(Site), "/", dir);
            site.AppPath = "";
            site.AppPathTranslated = dir;
            return site;
        }

        /// <summary>
        /// One request: a Page in the site's domain, joined to the site and to a recording callback.
        /// </summary>
        public static Callback Request(Site site, string verb, string url, string form)
        {
            Page page = (Page)site.CurrentDomain.CreateInstanceAndUnwrap(typeof(Page).Assembly.FullName, typeof(Page).FullName);
            Callback callback = new Callback();
            string[] parts = url.Split(new char[] { '?' }, 2);
            page.Site = site;
            page.Callback = callback;
            page.HttpVerbName = verb;
            page.FilePath = parts[0];
            page.QueryString = parts.Length > 1 ? parts[1] : "";
            page.RawUrl = url;
            string headers = "Host: localhost";
            if (form != null) {
                page.PostData = Encoding.UTF8.GetBytes(form);
                headers += "\r\nContent-Type: application/x-www-form-urlencoded\r\nContent-Length: " + page.PostData.Length;
            }
            page.RawRequestHeaders = headers;
            if (!page.Process()) {
                throw new InvalidOperationException(page.ErrorMessage);
            }
            return callback;
        }
    }

    /// <summary>
    /// The host's side of IAspNetPageCallback: records status, headers and body.
    /// </summary>
    public class Callback : MarshalByRefObject, IAspNetPageCallback
    {
        public string Status = "";
        public StringBuilder Headers = new StringBuilder();
        public MemoryStream Body = new MemoryStream();
        public bool Ended;

        public string BodyText {
            get { return Encoding.UTF8.GetString(Body.ToArray()); }
        }

        public void SendStatus(int StatusCode, string StatusDescription) { Status = StatusCode + " " + StatusDescription; }
        public void EndOfRequest() { Ended = true; }
        public void CloseConnection() { }
        public void SendHeader(string Name, string Value) { Headers.Append(Name + ": " + Value + "\r\n"); }
        public void SendCalculatedContentLength(int ContentLength) { }
        public void WriteBody(byte[] Data, int Offset, int Length) { Body.Write(Data, Offset, Length); }
        public void MapPath(string path, ref string MappedPath) { }
        public void Log(string Message) { }
        public void ReleaseResources() { }
        public string GetServerVariable(string name) { return null; }
    }
}
