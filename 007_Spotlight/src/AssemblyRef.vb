''' <summary>
''' Groups two assembly version strings as constants, readable without creating an instance.
''' </summary>
Friend Class AssemblyRef
    Public Const VsAssemblyVer As String = "7.0.5000.0"
    Public Const NdpAssemblyVer As String = "1.0.5000.0"
End Class
