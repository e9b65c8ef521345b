/*
 * Runs one HTTP request through the ASP.NET runtime for a host that supplies the request as plain
 * properties and receives the response through a callback. Process wraps the Page in an
 * AspNetRequest and passes it to HttpRuntime.ProcessRequest. The runtime pulls request data
 * through AspNetRequest's overrides, which read back from Page, and pushes the response through
 * AspNetRequest and Page to the callback. Status and headers go out as soon as the runtime sends
 * them, while body bytes are buffered and written only on FlushResponse. Site must be set before
 * Process, and RawRequestHeaders must be set for known headers to be found.
 */
using System;
using System.Text;
using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Collections;
using System.Runtime.InteropServices;

namespace IxneTro.AspNet
{
    /// <summary>
    /// String properties from FilePath to RemoteName, and RawRequestHeaders, return "" for a stored
    /// null. Every response method forwards to Callback only when one is set, so a Page without a
    /// callback still runs but drops its output.
    /// </summary>
    [Guid("FAEE64A2-696D-496D-B372-F68ACB7F97B0")]
    public class Page : MarshalByRefObject, IAspNetPage
    {
        private string m_FilePath = "";
        public string FilePath {
            get { return m_FilePath == null ? "" : m_FilePath; }
            set { m_FilePath = value; }
        }
        private string m_FilePathTranslated = "";
        public string FilePathTranslated {
            get { return m_FilePathTranslated == null ? "" : m_FilePathTranslated; }
            set { m_FilePathTranslated = value; }
        }
        private string m_HttpVerbName = "GET";
        public string HttpVerbName {
            get { return m_HttpVerbName == null ? "" : m_HttpVerbName; }
            set { m_HttpVerbName = value; }
        }
        private string m_HttpVersion = "HTTP/1.0";
        public string HttpVersion {
            get { return m_HttpVersion == null ? "" : m_HttpVersion; }
            set { m_HttpVersion = value; }
        }
        private string m_PathInfo = "";
        public string PathInfo {
            get { return m_PathInfo == null ? "" : m_PathInfo; }
            set { m_PathInfo = value; }
        }
        /// <summary>
        /// AspNetRequest.IsSecure compares the lower-cased value with "https", so "HTTPS" counts as
        /// secure and "" or "http" does not.
        /// </summary>
        private string m_Protocol = "http";
        public string Protocol {
            get { return m_Protocol == null ? "" : m_Protocol; }
            set { m_Protocol = value; }
        }
        private string m_QueryString = "";
        public string QueryString {
            get { return m_QueryString == null ? "" : m_QueryString; }
            set { m_QueryString = value; }
        }
        private string m_RawUrl = "";
        public string RawUrl {
            get { return m_RawUrl == null ? "" : m_RawUrl; }
            set { m_RawUrl = value; }
        }
        private string m_RemoteAddress = "";
        public string RemoteAddress {
            get { return m_RemoteAddress == null ? "" : m_RemoteAddress; }
            set { m_RemoteAddress = value; }
        }
        private string m_RemoteName = "";
        public string RemoteName {
            get { return m_RemoteName == null ? "" : m_RemoteName; }
            set { m_RemoteName = value; }
        }
        private int m_RemotePort = 0;
        public int RemotePort {
            get { return m_RemotePort; }
            set { m_RemotePort = value; }
        }
        /// <summary>
        /// Holds the whole request body; null means no body, in which case ReadRequestBytes returns
        /// 0.
        /// </summary>
        private byte [] m_PostData = null;
        public byte [] PostData {
            get { return m_PostData; }
            set { m_PostData = value; }
        }

        private string m_RawRequestHeaders = "";
        /// <summary>
        /// Indexed by the runtime's known-header index; stays null until RawRequestHeaders is first
        /// set, and until then GetKnownRequestHeader returns null for every index.
        /// </summary>
        private string[] m_KnownRequestHeaders = null;
        private Hashtable m_UnknownRequestHeaders = new Hashtable();

        public string RawRequestHeaders {
            get { return m_RawRequestHeaders == null ? "" : m_RawRequestHeaders; }
            set {
                // Both tables are reset before parsing, so headers from an earlier value never
                // survive a new assignment, including a null or empty one.
                m_KnownRequestHeaders = null;
                m_UnknownRequestHeaders.Clear();
                m_RawRequestHeaders = value;
                if (m_RawRequestHeaders == null) {
                    m_RawRequestHeaders = "";
                }
                // Sized to RequestHeaderMaximum so any index from GetKnownRequestHeaderIndex fits;
                // it is allocated even for empty input, so later lookups return null instead of
                // reading a null array.
                m_KnownRequestHeaders = new string[HttpWorkerRequest.RequestHeaderMaximum];
                if (value == null || value.Length == 0) {
                    return;
                }
                // Splitting on both CR and LF turns each CRLF into an empty entry that the loop
                // skips; for example "Host: a\r\nX-Id: 7" gives "Host: a", "" and "X-Id: 7".
                string[] pair = value.Split(new char[] { '\r', '\n' });
                foreach (string p in pair) {
                    if (p == null || p.Length == 0) {
                        continue;
                    }
                    // Only the first colon separates name from value, so "Host: localhost:8080"
                    // yields the value "localhost:8080"; lines without a colon, such as a request
                    // line, are ignored.
                    int i = p.IndexOf(':');
                    if (i < 0) {
                        continue;
                    }
                    // The name is trimmed and lower-cased before lookup, so unknown headers are
                    // stored under the same lower-case key that GetUnknownRequestHeader searches
                    // for.
                    string name = p.Substring(0, i).Trim().ToLower();
                    string val = p.Substring(i + 1).Trim();
                    int knowni = HttpWorkerRequest.GetKnownRequestHeaderIndex(name);
                    if (knowni >= 0) {
                        // A repeated header keeps only its last value; earlier lines are
                        // overwritten, not joined.
                        m_KnownRequestHeaders[knowni] = val;
                    }
                    else {
                        m_UnknownRequestHeaders[name] = val;
                    }
                }
            }
        }

        private bool m_ClientConnected = true;
        public bool ClientConnected {
            get { return m_ClientConnected; }
            set { m_ClientConnected = value; }
        }
        private IAspNetSite m_Site = null;
        public IAspNetSite Site {
            get { return m_Site; }
            set { m_Site = value; }
        }
        private IAspNetPageCallback m_Callback = null;
        public IAspNetPageCallback Callback {
            get { return m_Callback; }
            set { m_Callback = value; }
        }

        public void SendStatus(int StatusCode, string StatusDescription) {
            if (m_Callback != null) {
                m_Callback.SendStatus(StatusCode, StatusDescription);
            }
        }

        public void EndOfRequest() {
            if (m_Callback != null) {
                m_Callback.EndOfRequest();
            }
        }

        public void CloseConnection() {
            if (m_Callback != null) {
                m_Callback.CloseConnection();
            }
        }

        public void SendHeader(string Name, string Value) {
            if (m_Callback != null) {
                m_Callback.SendHeader(Name, Value);
            }
        }

        public void SendCalculatedContentLength(int ContentLength) {
            if (m_Callback != null) {
                m_Callback.SendCalculatedContentLength(ContentLength);
            }
        }

        public void WriteBody(byte[] Data, int Offset, int Length) {
            if (m_Callback != null) {
                m_Callback.WriteBody(Data, Offset, Length);
            }
        }

        /// <summary>
        /// Locking the site object makes concurrent MapPath callbacks from pages that share one
        /// site run one at a time; without a site the callback is called unlocked. MappedPath
        /// arrives holding AspNetRequest's own mapping and the callback may replace it.
        /// </summary>
        public void MapPath(string path, ref string MappedPath) {
            if (m_Callback != null) {
                if (m_Site != null) {
                    lock (m_Site) {
                        m_Callback.MapPath(path, ref MappedPath);
                    }
                }
                else {
                    m_Callback.MapPath(path, ref MappedPath);
                }
            }
        }

        public void Log(string Message) {
            if (m_Callback != null) {
                m_Callback.Log(Message);
            }
        }

        /// <summary>
        /// Cleared at the start of every Process call and set to the validation or exception
        /// message when Process fails.
        /// </summary>
        private string m_ErrorMessage = "";
        public string ErrorMessage {
            get { return m_ErrorMessage; }
        }

        /// <summary>
        /// Returns true only when a site is set and HttpRuntime.ProcessRequest returns without
        /// throwing; every failure leaves its reason in ErrorMessage.
        /// </summary>
        public bool Process() {
            bool b = false;
            try {
                m_ErrorMessage = "";
                b = (m_Site != null);
                if (!b) {
                    m_ErrorMessage = "Site can not be null.";
                    return b;
                }
                // A new worker request per call, so its status flags and buffered body start
                // fresh, while the body read position lives on Page.
                AspNetRequest wr = new AspNetRequest(m_Site, this);
                HttpRuntime.ProcessRequest(wr);
            }
            catch (System.Threading.ThreadAbortException ex) { // Release of resources...
                // Thread abort and domain unload also ask the callback to release resources; the
                // runtime re-raises ThreadAbortException when this block ends, so the caller sees
                // the abort rather than the false result.
                m_ErrorMessage = ex.Message;
                if (m_Callback != null) {
                    m_Callback.ReleaseResources();
                }
                b = false;
            }
            catch (AppDomainUnloadedException ex) { // Release of resources...
                m_ErrorMessage = ex.Message;
                if (m_Callback != null) {
                    m_Callback.ReleaseResources();
                }
                b = false;
            }
            catch (Exception ex) {
                // Other exceptions only record their message; ReleaseResources is not called for
                // them.
                m_ErrorMessage = ex.Message;
                b = false;
            }
            return b;
        }
        /// <summary>
        /// Offset of the next unread PostData byte; it starts at 0 and only ReadRequestBytes
        /// advances it, so the body is read once per Page.
        /// </summary>
        private int m_PostDataPosition = 0;
        /// <summary>
        /// Copies up to maxBytes from the current position into the start of buffer and returns the
        /// count. For a 10-byte body at position 6 with maxBytes 8, rest is 4, bytes 6 to 9 are
        /// copied, the position becomes 10 and the next call returns 0.
        /// </summary>
        public int ReadRequestBytes(byte [] buffer, int maxBytes) {
            if (m_PostData == null) {
                return 0;
            }
            int rest = m_PostData.Length - m_PostDataPosition;
            if (rest > maxBytes) {
                rest = maxBytes;
            }
            Buffer.BlockCopy(m_PostData, m_PostDataPosition, buffer, 0, rest);
            m_PostDataPosition += rest;
            return rest;
        }
        public string GetKnownRequestHeader(int index) {
            return m_KnownRequestHeaders == null ? null : m_KnownRequestHeaders[index];
        }
        public string GetUnknownRequestHeader(string name) {
            if (m_UnknownRequestHeaders == null) {
                return null;
            }
            int n = m_UnknownRequestHeaders.Count;
            // name must not be null; it is lower-cased to match the stored keys, and an absent
            // header gives null.
            return (string)m_UnknownRequestHeaders[name.ToLower()];
        }
        /// <summary>
        /// Builds one [name, value] pair per unknown header, with lower-case names, in the
        /// Hashtable's enumeration order, which is unspecified; with no unknown headers it returns
        /// an empty array.
        /// </summary>
        public string[][] GetUnknownRequestHeaders() {
            if (m_UnknownRequestHeaders == null) {
                return null;
            }
            string[][] headers = new string[m_UnknownRequestHeaders.Count][];
            IDictionaryEnumerator en = m_UnknownRequestHeaders.GetEnumerator();
            int index = 0;
            while (en.MoveNext()) {
                headers[index] = new string[2];
                headers[index][0] = (string)en.Key;
                headers[index][1] = (string)en.Value;
                index++;
            }
            return headers;
        }

        private bool m_Logging = false;
        public bool Logging {
            get { return m_Logging; }
            set { m_Logging = value; }
        }

        /// <summary>
        /// Returns null with no callback, which AspNetRequest.GetServerVariable treats as missing
        /// and answers from the site instead.
        /// </summary>
        public string GetServerVariable(string name) {
            if (m_Callback != null) {
                return m_Callback.GetServerVariable(name);
            }
            return null;
        }

        private IntPtr m_UserToken = IntPtr.Zero;
        public IntPtr UserToken {
            get { return m_UserToken; }
            set { m_UserToken = value; }
        }
    }

    /// <summary>
    /// Adapts a Page to the HttpWorkerRequest the runtime calls during ProcessRequest. Request
    /// getters read the Page's fields and log each value when Logging is on. Status and headers are
    /// forwarded at once; body bytes are copied into m_ResponseBodyBytes and written only by
    /// FlushResponse.
    /// </summary>
    internal class AspNetRequest : HttpWorkerRequest
    {
        static char[] s_badPathChars = new char[] { '%', '>', '<', '$', ':'};
        private IAspNetSite m_Site = null;
        private Page m_Page = null;
        /// <summary>
        /// Becomes true on the first FlushResponse; after that every response header and
        /// content-length call is dropped.
        /// </summary>
        bool m_headersSent = false;
        bool m_StatusSent = false;
        /// <summary>
        /// Default status 200 OK, sent by the first FlushResponse when the runtime never called
        /// SendStatus.
        /// </summary>
        int m_StatusCode = 200;
        string m_StatusDescription = "OK";
        /// <summary>
        /// Copies of body chunks in arrival order, waiting for the next FlushResponse.
        /// </summary>
        ArrayList m_ResponseBodyBytes = new ArrayList();

        public AspNetRequest(IAspNetSite site, Page page) {
            m_Site = site;
            m_Page = page;
            m_headersSent = false;
        }
        bool IsBadPath() {
            if (m_Page.FilePath == null) {
                return true;
            }
            if (m_Page.FilePath.IndexOfAny(s_badPathChars) >= 0) {
                return true;
            }
            if (m_Page.FilePath.IndexOf("..") >= 0) {
                return true;
            }
            return false;
        }
        public override string GetUriPath() {
            if (m_Page.Logging) {
                m_Page.Log("Uri path: " + m_Page.FilePath);
            }
            return m_Page.FilePath;
        }
        public override string GetQueryString() {
            if (m_Page.Logging) {
                m_Page.Log("Query string: " + m_Page.QueryString);
            }
            return m_Page.QueryString;
        }
        public override byte[] GetQueryStringRawBytes() {
            if (m_Page.Logging) {
                m_Page.Log("Query string raw bytes: " + m_Page.QueryString);
            }
            return Encoding.ASCII.GetBytes(m_Page.QueryString);
        }
        public override string GetRawUrl() {
            if (m_Page.Logging) {
                m_Page.Log("Raw URL: " + m_Page.RawUrl);
            }
            return m_Page.RawUrl;
        }
        public override string GetHttpVerbName() {
            if (m_Page.Logging) {
                m_Page.Log("Http verb name: " + m_Page.HttpVerbName);
            }
            return m_Page.HttpVerbName;
        }
        public override string GetHttpVersion() {
            if (m_Page.Logging) {
                m_Page.Log("Http version: " + m_Page.HttpVersion);
            }
            return m_Page.HttpVersion;
        }
        public override string GetRemoteAddress() {
            if (m_Page.Logging) {
                m_Page.Log("Remote address: " + m_Page.RemoteAddress);
            }
            return m_Page.RemoteAddress;
        }
        public override int GetRemotePort() {
            if (m_Page.Logging) {
                m_Page.Log("Remote port: " + m_Page.RemotePort.ToString());
            }
            return m_Page.RemotePort;
        }
        public override string GetRemoteName() {
            // An empty RemoteName falls back to RemoteAddress; the getter turns null into "", so
            // an unset name falls back too.
            string s = m_Page.RemoteName == "" ? m_Page.RemoteAddress : m_Page.RemoteName;
            if (m_Page.Logging) {
                m_Page.Log("Remote name: " + s);
            }
            return s;
        }
        public override bool IsSecure() {
            bool b = m_Page.Protocol.ToLower() == "https";
            if (m_Page.Logging) {
                m_Page.Log("Is secure: " + b.ToString());
            }
            return b;
        }
        public override string GetLocalAddress() {
            if (m_Page.Logging) {
                m_Page.Log("Local address: " + m_Site.LocalAddress);
            }
            return m_Site.LocalAddress;
        }
        public override int GetLocalPort() {
            if (m_Page.Logging) {
                m_Page.Log("Local port: " + m_Site.LocalPort.ToString());
            }
            return m_Site.LocalPort;
        }
        public override string GetFilePath() {
            if (m_Page.Logging) {
                m_Page.Log("File path: " + m_Page.FilePath);
            }
            return m_Page.FilePath;
        }
        public override string GetFilePathTranslated() {
            if (m_Page.Logging) {
                m_Page.Log("File path translated: " + m_Page.FilePathTranslated);
            }
            return m_Page.FilePathTranslated;
        }
        public override string GetPathInfo() {
            if (m_Page.Logging) {
                m_Page.Log("Path info: " + m_Page.PathInfo);
            }
            return m_Page.PathInfo;
        }
        public override string GetAppPath() {
            if (m_Page.Logging) {
                m_Page.Log("App path: /" + m_Site.AppPath);
            }
            // Prefixes "/" to the site's AppPath, so an AppPath of "shop" yields "/shop".
            return "/" + m_Site.AppPath;
        }
        public override string GetAppPathTranslated() {
            if (m_Page.Logging) {
                m_Page.Log("App path translated = " + m_Site.AppPathTranslated);
            }
            return m_Site.AppPathTranslated;
        }

        /// <summary>
        /// The whole PostData is offered as already loaded, and the next override reports it as
        /// complete.
        /// </summary>
        public override byte[] GetPreloadedEntityBody() {
            if (m_Page.Logging) {
                m_Page.Log("Preloaded entity body = null");
            }
            return m_Page.PostData;
        }
        public override bool IsEntireEntityBodyIsPreloaded() {
            if (m_Page.Logging) {
                m_Page.Log("Is entire body preloaded = true");
            }
            return true;
        }
        public override int ReadEntityBody(byte[] buffer, int size) {
            if (m_Page.Logging) {
                m_Page.Log("Read entity body");
            }
            return m_Page.ReadRequestBytes(buffer, size);
        }
        public override string GetKnownRequestHeader(int index) {
            string s = m_Page.GetKnownRequestHeader(index);
            if (m_Page.Logging) {
                m_Page.Log("Known request header: " + GetKnownRequestHeaderName(index) + " = " + s);
            }
            return s;
        }
        public override string GetUnknownRequestHeader(string name) {
            string s = m_Page.GetUnknownRequestHeader(name);
            if (m_Page.Logging) {
                m_Page.Log("Unknown request header: " + name + " = " + s);
            }
            return s;
        }
        public override string[][] GetUnknownRequestHeaders() {
            if (m_Page.Logging) {
                m_Page.Log("Unknown request headers");
            }
            return m_Page.GetUnknownRequestHeaders();
        }

        /// <summary>
        /// Looks in three places, treating null and "" alike as missing: the page's callback, then
        /// the site's table, then two built-in answers. The switch is case-sensitive, so "ALL_RAW"
        /// with no other answer gives the raw header text while "all_raw" gets no fallback, even
        /// though the site lookup ignores case.
        /// </summary>
        public override string GetServerVariable(string name) {
            string s = m_Page.GetServerVariable(name);
            if (s == null || s.Length == 0) {
                s = m_Site.GetServerVariable(name);
            }
            if (s == null || s.Length == 0) {
                switch (name) {
                    case "ALL_RAW":
                        s = m_Page.RawRequestHeaders;
                        break;
                    case "SERVER_PROTOCOL":
                        // This fallback is fixed at HTTP/1.0 and does not follow Page.HttpVersion.
                        s = "HTTP/1.0";
                        break;
                    default:
                        break;
                }
            }
            if (m_Page.Logging) {
                m_Page.Log("Server variable: " + name + " = " + s);
            }
            return s;
        }
        public override string GetServerName() {
            if (m_Page.Logging) {
                m_Page.Log("Server name: " + m_Site.ServerName);
            }
            string s = m_Site.ServerName;
            if (s == null || s.Length == 0) {
                s = m_Site.LocalAddress;
            }
            return s;
        }

        /// <summary>
        /// Maps a virtual path by its first segment: the app's own name maps under
        /// AppPathTranslated, a registered virtual directory under its physical path, and for a
        /// root app anything else under AppPathTranslated. Slashes become backslashes, and the
        /// callback gets the last word through its ref argument.
        /// </summary>
        public override string MapPath(string path) {
            if (path == null) {
                path = "";
            }
            string RequestPath = path;
            string MapPath = string.Empty;
            string appphysicalpath = m_Site.AppPathTranslated;
            // Lower-cased so the first-segment comparison below ignores case; for an AppPath of
            // "Shop" this is "/shop".
            string appvirtualpath = "/" + m_Site.AppPath.ToLower();

            if (appphysicalpath == null) {
                appphysicalpath = "";
            }
            // The site keeps AppPathTranslated with a trailing backslash; dropping it here avoids
            // a doubled separator when the remainder, which starts with '/', is appended.
            if (appphysicalpath.EndsWith("\\")) {
                appphysicalpath = appphysicalpath.Substring(0, appphysicalpath.Length -1);
            }
            if (path == null || path.Length == 0) {
                path = appvirtualpath;
            }
            // The first segment lies between the leading character and the next '/': for
            // "/shop/img/a.png" i is 5 and directory is "shop"; for "/shop" there is no second
            // slash and directory is "shop" too.
            int i = path.IndexOf('/', 1);
            string directory;
            if (i >= 0) {
                directory = path.Substring(1, i-1);
            }
			else {
				directory = path.Substring(1);
			}
			directory = directory.ToLower();
            // Only a whole first segment matches, so "/shopping" does not match an app named
            // "shop". For app "shop" with physical path "C:\web\shop", "/Shop/img/a.png" leaves
            // "/img/a.png" and maps to "C:\web\shop\img\a.png" after slash conversion.
            if (appvirtualpath.Length > 1 && directory == appvirtualpath.Substring(1)) {
                string s = path.Substring(appvirtualpath.Length);
                if (s.Length == 0 || s[0] != '/') {
                    s = '/' + s;
                }
                MapPath = appphysicalpath + s;
            }
            else {
                // GetVirtualDirectoryPath returns "" for an unknown name, which sends control on
                // to the root-app case.
                string vpath = m_Site.GetVirtualDirectoryPath(directory);
                if (vpath != null && vpath.Length > 0) {
                    string s = path.Substring(directory.Length+1);
                    if (s.Length == 0 || s[0] != '/') {
                        s = '/' + s;
                    }
                    MapPath = vpath + s;
                }
                else if (appvirtualpath == "/") {
                    string s = path.Substring(appvirtualpath.Length);
                    if (s.Length == 0 || s[0] != '/') {
                        s = '/' + s;
                    }
                    MapPath = appphysicalpath + s;
                }
            }
            if (MapPath != null) {
                MapPath = MapPath.Replace('/', '\\');
                // A trailing backslash is dropped except on a drive root, so "C:\web\" becomes
                // "C:\web" while "C:\" stays as it is.
                if (MapPath.EndsWith("\\") && !MapPath.EndsWith(":\\")) {
                    MapPath = MapPath.Substring(0, MapPath.Length -1);
                }
            }
            // The original request path, not the defaulted one, is passed to the callback, which
            // may keep or replace the computed mapping.
            m_Page.MapPath(RequestPath, ref MapPath);
            if (m_Page.Logging) {
                m_Page.Log("Map path: " + RequestPath + " - " + (MapPath != null ? MapPath : "<null>"));
            }
            return MapPath;
        }

        public override void SendStatus(int statusCode, string statusDescription) {
            // The status is remembered so FlushResponse does not send a default one afterwards.
            m_StatusCode = statusCode;
            m_StatusDescription = statusDescription;
            m_Page.SendStatus(m_StatusCode, m_StatusDescription);
            m_StatusSent = true;
        }

        public override void SendKnownResponseHeader(int index, string value) {
            if (m_headersSent) {
                return;
            }
            m_Page.SendHeader(GetKnownResponseHeaderName(index), value);
        }

        public override void SendUnknownResponseHeader(string name, string value) {
            if (m_headersSent) {
                return;
            }
            m_Page.SendHeader(name, value);
        }

        public override void SendCalculatedContentLength(int contentLength) {
            if (!m_headersSent) {
                m_Page.SendCalculatedContentLength(contentLength);
            }
        }

        public override bool HeadersSent() {
            return m_headersSent;
        }

        public override bool IsClientConnected() {
            bool b = m_Page.ClientConnected;
            if (m_Page.Logging) {
                m_Page.Log("Client connected: " + (b ? "true" : "false"));
            }
            return b;
        }

        public override void CloseConnection() {
            m_Page.CloseConnection();
        }


        /// <summary>
        /// The bytes are copied because SendResponseFromFileStream reuses one 64 KB buffer across
        /// reads; a zero or negative length adds nothing.
        /// </summary>
        public override void SendResponseFromMemory(byte[] data, int length) {
            if (length > 0) {
                byte[] response = new byte[length];
                Buffer.BlockCopy(data, 0, response, 0, length);
                m_ResponseBodyBytes.Add(response);
            }
        }
        public override void SendResponseFromFile(string filename, long offset, long length)
        {
            // A zero length returns before the file is opened; the stream is closed in finally
            // even when reading throws.
            if (length == 0)
            {
                return;
            }
            FileStream f = null;
            try
            {
                f = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read);
                SendResponseFromFileStream(f, offset, length);
            }
            finally
            {
                if (f != null)
                {
                    f.Close();
                }
            }
        }
        public override void SendResponseFromFile(IntPtr handle, long offset, long length)
        {
            if (length == 0)
            {
                return;
            }
            FileStream f = null;
            try
            {
                // The final false argument leaves the handle owned by the caller, so closing the
                // stream does not close the handle.
                f = new FileStream(handle, FileAccess.Read, false);
                SendResponseFromFileStream(f, offset, length);
            }
            finally
            {
                if (f != null)
                {
                    f.Close();
                }
            }
        }

        private void SendResponseFromFileStream(FileStream f, long offset, long length)
        {
            long fileSize = f.Length;
            // A length of -1 means from offset to the end of the file: with a 100-byte file and
            // offset 30 it becomes 70. Out-of-range requests, such as length 80 at offset 30, send
            // nothing.
            if (length == -1L)
            {
                length = fileSize - offset;
            }
            if ((length <= 0L) || (offset < 0L) || (length > (fileSize - offset)))
            {
                return;
            }
            if (offset > 0L)
            {
                f.Seek(offset, SeekOrigin.Begin);
            }
            byte[] buffer;
            int num;
            // Up to 64 KB is sent in one read; only the bytes Read actually returned are queued.
            if (length <= 0x10000L)
            {
                buffer = new byte[(int) length];
                num = f.Read(buffer, 0, (int) length);
                SendResponseFromMemory(buffer, num);
                return;
            }
            // Larger ranges go out in 64 KB chunks with a flush between them, so chunks do not
            // pile up in the body buffer. A 150000-byte range reads 65536, 65536 and 18928 bytes,
            // flushing after the first two.
            buffer = new byte[0x10000];
            int i = (int) length;
            while (i > 0)
            {
                int count = (i >= 0x10000) ? 0x10000 : i;
                num = f.Read(buffer, 0, count);
                SendResponseFromMemory(buffer, num);
                i -= num;
                if ((i > 0) && (num > 0))
                {
                    FlushResponse(false);
                }
            }
        }

        public override void FlushResponse(bool finalFlush)
        {
            // The first flush sends the status if the runtime has not, using the stored code and
            // description, and from then on headers count as sent.
            if (!m_headersSent) {
                if (!m_StatusSent) {
                    SendStatus(m_StatusCode, m_StatusDescription);
                }
                m_headersSent = true;
            }

            if (m_ResponseBodyBytes != null) {
                // Chunks are written in arrival order and each slot is cleared after writing; the
                // list is then replaced so the next flush starts empty.
                for (int i=0; i<m_ResponseBodyBytes.Count; i++) {
                    byte[] response = (byte[])m_ResponseBodyBytes[i];
                    if (response != null) {
                        m_Page.WriteBody(response, 0, response.Length);
                    }
                    m_ResponseBodyBytes[i] = null;
                }
            }
            m_ResponseBodyBytes = new ArrayList();
            if (finalFlush) {
                m_Page.CloseConnection();
            }
        }
        public override void EndOfRequest()
        {
            m_Page.EndOfRequest();
        }

        public override IntPtr GetUserToken() {
            if (m_Page.Logging) {
                m_Page.Log("User token: " + m_Page.UserToken);
            }
            return m_Page.UserToken;
        }

        public override string MachineConfigPath {
            get {
                // The config path is built from the folder holding the assembly that defines
                // object, as "<dir>\Config\machine.config", with forward slashes first turned into
                // backslashes.
                string s = System.Reflection.Assembly.GetAssembly(typeof(object)).Location.Replace('/', '\\');
                s = Path.GetDirectoryName(s);
                s = Path.Combine(s, "Config");
                s = Path.Combine(s, "machine.config");
                if (m_Page.Logging) {
                    m_Page.Log("Machine config path = " + s);
                }
                return s;
            }
        }
        public override string MachineInstallDirectory {
            get {
                if (m_Page.Logging) {
                    m_Page.Log("Machine install directory = " + HttpRuntime.AspInstallDirectory);
                }
                return HttpRuntime.AspInstallDirectory;
            }
        }
    }
}
