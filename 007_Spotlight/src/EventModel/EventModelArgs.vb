Namespace EventModel

    <Serializable()> _
    Public Delegate Sub EventModelEventHandler(ByVal Sender As Object, ByVal e As EventModelEventArgs)

    ''' <summary>
    ''' g_objEventModel stays Nothing until something assigns it.
    ''' </summary>
    Friend Module MainModule

        ' This is the main Event Model definition for application.
        Public g_objEventModel As Spotlight.EventModel.EventModel


    End Module

End Namespace
