/*
 * Declares a COM interface for a hosted site's settings: application paths, local address and
 * port, server variables, virtual directory mappings, plus locking and garbage-collection calls.
 */
using System;
using System.Runtime.InteropServices;

namespace IxneTro.AspNet  
{
  [GuidAttribute("F58E1572-E85D-4B49-B667-CC596C487C93")]
  [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
  public interface IAspNetSite
  {
    string AppPath { get; set; }
    string AppPathTranslated { get; set; }
    string LocalAddress { get; set; }
    int LocalPort { get; set; }
    string ServerVariables { get; set; }
    string GetServerVariable(string name);
    AppDomain CurrentDomain{ get; }
    void Lock();
    void Unlock();
    void GCCollect();
    string VirtualDirectories { get; set; }
    string GetVirtualDirectoryPath(string VirtualDir);
    void SetVirtualDirectoryPath(string VirtualDir, string PhysicalPath);
    string ServerName { get; set; }
  }
}
