/*
 * Declares the COM interface, based on IUnknown, through which a host describes one HTTP request
 * field by field, attaches a site and a response callback, and then calls Process; ErrorMessage is
 * read-only.
 */
using System;
using System.Web;
using System.Runtime.InteropServices;

namespace IxneTro.AspNet
{
    [Guid("D21CA738-1FA6-45ED-85D9-C0AA6DEDB656"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAspNetPage
    {
        string FilePath { get; set; }
        string FilePathTranslated { get; set; }
        string HttpVerbName { get; set; }
        string HttpVersion { get; set; }
        string PathInfo { get; set; }
        string Protocol { get; set; }
        string QueryString { get; set; }
        string RawUrl { get; set; }
        string RemoteAddress { get; set; }
        string RemoteName { get; set; }
        int RemotePort { get; set; }
        byte[] PostData { get; set; }
        string RawRequestHeaders { get; set; }
        bool ClientConnected { get; set; }
        IAspNetSite Site { get; set; }
        IAspNetPageCallback Callback { get; set; }
        bool Logging { get; set; }
        /// <summary>
        /// In Page, ErrorMessage holds the reason the last Process call returned false.
        /// </summary>
        string ErrorMessage { get; }

        bool Process();
        IntPtr UserToken { get; set; }
    }
}
