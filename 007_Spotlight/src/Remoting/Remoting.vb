Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Http
Imports System.Runtime.Serialization.Formatters

Namespace Remoting
  ''' <summary>
  ''' Builds HTTP remoting channels with either a binary or a SOAP formatter. The channel is
  ''' returned unregistered, so the caller must register it with ChannelServices before it carries
  ''' calls.
  ''' </summary>
  Public NotInheritable Class Remoting
    ''' <summary>
    ''' Returns Nothing when RemoteFormatterType matches neither Binary nor SOAP, because
    ''' ReturnChannel is then never assigned.
    ''' </summary>
    Public Shared Function InitializeServerChannel(Optional ByVal PortNumber As Int32 = 1337, Optional ByVal RemoteFormatterType As Enums.RemoteFormatterType = Enums.RemoteFormatterType.Binary) As HttpChannel
      Dim ReturnChannel As HttpChannel
      Dim SoapServerSinkProvider As SoapServerFormatterSinkProvider
      Dim SoapClientSinkProvider As SoapClientFormatterSinkProvider
      Dim BinaryServerSinkProvider As BinaryServerFormatterSinkProvider
      Dim BinaryClientSinkProvider As BinaryClientFormatterSinkProvider
      Dim SoapChannel As HttpChannel
      Dim BinaryChannel As HttpChannel
      Dim PropertiesForEachChannel As IDictionary = New Hashtable
      Dim SharedProperties As IDictionary = New Hashtable
      Dim ReturnValue As HttpChannel = Nothing
      Try
        ' The "port" entry goes to the channel itself. Because the channel also gets a server sink
        ' provider, it listens on this port.
        SharedProperties("port") = PortNumber
        ' typeFilterLevel "Low" is passed only to the server formatter sink. It limits which types
        ' that sink will deserialize from incoming calls, and types that need the Full level are
        ' refused.
        PropertiesForEachChannel("typeFilterLevel") = "Low"
        Select Case RemoteFormatterType
          Case Enums.RemoteFormatterType.Binary
            BinaryServerSinkProvider = New BinaryServerFormatterSinkProvider(PropertiesForEachChannel, Nothing)
            BinaryClientSinkProvider = New BinaryClientFormatterSinkProvider
            ' Passing both providers yields one channel that sends requests through the client
            ' formatter and receives them through the server formatter.
            BinaryChannel = New HttpChannel(SharedProperties, BinaryClientSinkProvider, BinaryServerSinkProvider)
            ReturnChannel = BinaryChannel
          Case Enums.RemoteFormatterType.SOAP
            SoapServerSinkProvider = New SoapServerFormatterSinkProvider(PropertiesForEachChannel, Nothing)
            SoapClientSinkProvider = New SoapClientFormatterSinkProvider
            SoapChannel = New HttpChannel(SharedProperties, SoapClientSinkProvider, SoapServerSinkProvider)
            ReturnChannel = SoapChannel
        End Select
      Catch SystemException As System.Exception
        ' Rewrapping keeps only the text. Callers catch a plain System.Exception whose message is
        ' the original ToString, and the original exception type is lost.
        Throw New System.Exception(SystemException.ToString)
      Finally
        ' These lines only clear local references; nothing is disposed here, and the returned
        ' channel is unaffected.
        If Not PropertiesForEachChannel Is Nothing Then
          PropertiesForEachChannel = Nothing
        End If
        If Not SharedProperties Is Nothing Then
          SharedProperties = Nothing
        End If
        If Not BinaryServerSinkProvider Is Nothing Then
          BinaryServerSinkProvider = Nothing
        End If
        If Not BinaryClientSinkProvider Is Nothing Then
          BinaryClientSinkProvider = Nothing
        End If
        If Not SoapServerSinkProvider Is Nothing Then
          SoapServerSinkProvider = Nothing
        End If
        If Not SoapClientSinkProvider Is Nothing Then
          SoapClientSinkProvider = Nothing
        End If
      End Try
      ReturnValue = ReturnChannel
      Return ReturnValue
    End Function

    ''' <summary>
    ''' Built the same way as InitializeServerChannel; only the default port differs. Port 0 lets
    ''' the HTTP channel choose a free port for its server side instead of a fixed one.
    ''' </summary>
    Public Shared Function InitializeClientChannel(Optional ByVal PortNumber As Int32 = 0, Optional ByVal RemoteFormatterType As Enums.RemoteFormatterType = Enums.RemoteFormatterType.Binary) As HttpChannel
      Dim ReturnChannel As HttpChannel
      Dim SoapServerSinkProvider As SoapServerFormatterSinkProvider
      Dim SoapClientSinkProvider As SoapClientFormatterSinkProvider
      Dim BinaryServerSinkProvider As BinaryServerFormatterSinkProvider
      Dim BinaryClientSinkProvider As BinaryClientFormatterSinkProvider
      Dim SoapChannel As HttpChannel
      Dim BinaryChannel As HttpChannel
      Dim PropertiesForEachChannel As IDictionary = New Hashtable
      Dim SharedProperties As IDictionary = New Hashtable
      Dim ReturnValue As HttpChannel = Nothing
      Try
        SharedProperties("port") = PortNumber
        PropertiesForEachChannel("typeFilterLevel") = "Low"
        ' Any other formatter value leaves ReturnChannel unassigned, so Nothing is returned.
        Select Case RemoteFormatterType
          Case Enums.RemoteFormatterType.Binary
            BinaryServerSinkProvider = New BinaryServerFormatterSinkProvider(PropertiesForEachChannel, Nothing)
            BinaryClientSinkProvider = New BinaryClientFormatterSinkProvider
            BinaryChannel = New HttpChannel(SharedProperties, BinaryClientSinkProvider, BinaryServerSinkProvider)
            ReturnChannel = BinaryChannel
          Case Enums.RemoteFormatterType.SOAP
            SoapServerSinkProvider = New SoapServerFormatterSinkProvider(PropertiesForEachChannel, Nothing)
            SoapClientSinkProvider = New SoapClientFormatterSinkProvider
            SoapChannel = New HttpChannel(SharedProperties, SoapClientSinkProvider, SoapServerSinkProvider)
            ReturnChannel = SoapChannel
        End Select
      Catch SystemException As System.Exception
        ' The original exception type is lost here too; only its ToString text survives as the
        ' message.
        Throw New System.Exception(SystemException.ToString)
      Finally
        If Not PropertiesForEachChannel Is Nothing Then
          PropertiesForEachChannel = Nothing
        End If
        If Not SharedProperties Is Nothing Then
          SharedProperties = Nothing
        End If
        If Not BinaryServerSinkProvider Is Nothing Then
          BinaryServerSinkProvider = Nothing
        End If
        If Not BinaryClientSinkProvider Is Nothing Then
          BinaryClientSinkProvider = Nothing
        End If
        If Not SoapServerSinkProvider Is Nothing Then
          SoapServerSinkProvider = Nothing
        End If
        If Not SoapClientSinkProvider Is Nothing Then
          SoapClientSinkProvider = Nothing
        End If
      End Try
      ReturnValue = ReturnChannel
      Return ReturnValue
    End Function
  End Class
End Namespace
