/*
 * Declares the COM callback, based on IUnknown, that a host supplies so request processing can
 * send status, headers and body bytes back, end or close the request, map paths, log, and look up
 * server variables.
 */
using System;
using System.Web;
using System.Runtime.InteropServices;

namespace IxneTro.AspNet
{
    [Guid("3BE516EE-045D-422D-913A-A392BE71C8FC"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IAspNetPageCallback
    {
        void SendStatus(int StatusCode, string StatusDescription);
        void EndOfRequest();
        void CloseConnection();
        void SendHeader(string Name, string Value);
        void SendCalculatedContentLength(int ContentLength);
        void WriteBody(byte[] Data, int Offset, int Length);
        void MapPath(string path, ref string MappedPath);
        void Log(string Message);
        void ReleaseResources();
        string GetServerVariable(string name);
    }
}
