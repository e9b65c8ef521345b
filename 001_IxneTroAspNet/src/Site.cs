/*
 * Keeps the settings that pages of one application share: the app's virtual name and physical
 * folder, the local address and port, server variables and virtual directory mappings, the last
 * two editable as CRLF-separated name=value text. As a MarshalByRefObject it gets a remoting lease
 * stretched to IdleTimeout minutes. The path setters and the server-variable and virtual-directory
 * members lock the instance, the same monitor Lock and Unlock take. Process runs a page through
 * SimpleWorkerRequest and returns its output text.
 */
using System;
using System.Web;
using System.Web.Hosting;
using System.IO;
using System.Collections;
using System.Runtime.Remoting.Channels;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Lifetime;
using System.Threading;

namespace IxneTro.AspNet
{
    [Guid("4731AFA7-CE01-4A2A-93D2-84537535132A")]
    public class Site : MarshalByRefObject, IAspNetSite
    {
        public override object InitializeLifetimeService()
        {
            // Sets the lease only while it is still Initial: first lease and renew-on-call both
            // last IdleTimeout minutes, so with the default 900 the site stays alive until about
            // 15 hours pass without a call. Because IdleTimeout is static and read here, a change
            // affects only leases created later.
            ILease lease = (ILease)base.InitializeLifetimeService();
            if (lease.CurrentState == LeaseState.Initial)
            {
                lease.InitialLeaseTime = TimeSpan.FromMinutes(IdleTimeout);
                lease.RenewOnCallTime = TimeSpan.FromMinutes(IdleTimeout);
                lease.SponsorshipTimeout = TimeSpan.FromMinutes(5);
            }
            return lease;
        }


        private static int m_IdleTimeout = 900;
        public static int IdleTimeout {
            get { return m_IdleTimeout; }
            set { m_IdleTimeout = value;  }
        }

        public AppDomain CurrentDomain {
            get { return Thread.GetDomain(); }
        }

        /// <summary>
        /// Takes the same monitor as the lock(this) blocks in this class, so while it is held the
        /// locked members wait on other threads; Unlock must come from the thread that called Lock,
        /// since Monitor.Exit throws otherwise.
        /// </summary>
        public void Lock() {
            System.Threading.Monitor.Enter(this);
        }

        public void Unlock() {
            System.Threading.Monitor.Exit(this);
        }

        public void GCCollect() {
            GC.Collect();
        }

        private string m_AppPath = "/";
        public string AppPath {
            get { return m_AppPath == null ? "" : m_AppPath; }
            // Stored as given, with null turned into ""; AspNetRequest prefixes "/" to build the
            // virtual path.
            set {
                lock (this) {
                    m_AppPath = value;
                    if (m_AppPath == null) {
                        m_AppPath = "";
                    }
                }
            }
        }
        private string m_AppPathTranslated = "";
        public string AppPathTranslated {
            get { return m_AppPathTranslated == null ? "" : m_AppPathTranslated; }
            set {
                lock (this) {
                    m_AppPathTranslated = value;
                    if (m_AppPathTranslated == null) {
                        m_AppPathTranslated = "";
                    }
                    // A non-empty path always ends with a backslash, so "C:\web" is stored as
                    // "C:\web\" while "" stays empty.
                    if (m_AppPathTranslated.Length > 0 && m_AppPathTranslated[m_AppPathTranslated.Length - 1] != '\\') {
                        m_AppPathTranslated += "\\";
                    }
                }
            }
        }
        private string m_LocalAddress = "127.0.0.1";
        public string LocalAddress {
            get { return m_LocalAddress == null ? "" : m_LocalAddress; }
            set { m_LocalAddress = value;  }
        }
        private int m_LocalPort = 80;
        public int LocalPort {
            get { return m_LocalPort; }
            set { m_LocalPort = value; }
        }

        private Hashtable m_ServerVariables = new Hashtable();
        public string ServerVariables {
            // Rebuilds the text form with CRLF between entries, lower-case names and Hashtable
            // order.
            get {
                lock (this) {
                    if (m_ServerVariables == null) {
                        return "";
                    }
                    string s = "";
                    IDictionaryEnumerator en = m_ServerVariables.GetEnumerator();
                    while (en.MoveNext()) {
                        if (s.Length > 0) {
                            s += "\r\n";
                        }
                        s += (string)en.Key + "=" + (string)en.Value;
                    }
                    return s;
                }
            }
            // Replaces the whole table. Lines are split at the first '=', names lower-cased but
            // not trimmed, values kept whole, so "HTTPS=on\r\nX=a=b" stores https as "on" and x as
            // "a=b"; lines without '=' are skipped and a repeated name keeps its last value.
            set {
                lock (this) {
                    m_ServerVariables.Clear();
                    if (value == null || value.Length == 0) {
                        return;
                    }
                    string[] pair = value.Split(new char[] {'\r', '\n'});
                    if (pair == null) {
                        return;
                    }
                    foreach (string p in pair) {
                        if (p == null || p.Length == 0) {
                            continue;
                        }
                        int i = p.IndexOf('=');
                        if (i < 0) {
                            continue;
                        }
                        string name = p.Substring(0, i).ToLower();
                        string val = p.Substring(i + 1);
                        m_ServerVariables[name] = val;
                    }
                }
            }
        }
        /// <summary>
        /// Static, so every Site in the application domain shares one server name although the
        /// property is per instance.
        /// </summary>
        private static string m_ServerName = "";
        public string ServerName {
            get { return m_ServerName; }
            set { m_ServerName = value; }
        }
        public string GetServerVariable(string name) {
            lock (this) {
                if (m_ServerVariables == null) {
                    return null;
                }
                // Lookups ignore case because stored names are lower-cased; an absent name gives
                // null and a null name throws.
                return (string)m_ServerVariables[name.ToLower()];
            }
        }

        private Hashtable m_VirtualDirs = new Hashtable();
        public string GetVirtualDirectoryPath(string VirtualDir) {
            lock (this) {
                object v = m_VirtualDirs[VirtualDir.ToLower()];
                // An unknown directory gives "", which AspNetRequest.MapPath treats as no mapping.
                return v == null ? "" : (string)v;
            }
        }
        public void SetVirtualDirectoryPath(string VirtualDir, string PhysicalPath) {
            lock (this) {
                m_VirtualDirs[VirtualDir.ToLower()] = PhysicalPath;
            }
        }

        /// <summary>
        /// Runs page with query through SimpleWorkerRequest into a string; on an exception the
        /// exception's message is returned in place of the output.
        /// </summary>
        public string Process(string page, string query) {
            StringWriter w = new StringWriter();
            try {
                SimpleWorkerRequest wr = new SimpleWorkerRequest(page, query, w);
                HttpRuntime.ProcessRequest(wr);
            }
            catch (Exception ex) {
                return ex.Message;
            }
            return w.ToString();
        }

        public string VirtualDirectories {
            get {
                lock (this) {
                    string s = "";
                    IDictionaryEnumerator en = m_VirtualDirs.GetEnumerator();
                    while (en.MoveNext()) {
                        if (s.Length > 0) {
                            s += "\r\n";
                        }
                        s += (string)en.Key + "=" + (string)en.Value;
                    }
                    return s;
                }
            }
            // Same format and rules as ServerVariables: the table is replaced, names lower-cased,
            // split at the first '='.
            set {
                lock (this) {
                    m_VirtualDirs.Clear();
                    if (value == null || value.Length == 0) {
                        return;
                    }
                    string[] pair = value.Split(new char[] {'\r', '\n'});
                    if (pair == null) {
                        return;
                    }
                    foreach (string p in pair) {
                        if (p == null || p.Length == 0) {
                            continue;
                        }
                        int i = p.IndexOf('=');
                        if (i < 0) {
                            continue;
                        }
                        string name = p.Substring(0, i).ToLower();
                        string val = p.Substring(i + 1);
                        m_VirtualDirs[name] = val;
                    }
                }
            }
        }
    }
}
