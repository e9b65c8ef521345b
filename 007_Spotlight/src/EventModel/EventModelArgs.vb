' Defines the event signature for the event model: handlers receive the sender plus an
' EventModelEventArgs whose event type and message are read-only fields fixed by the constructor.
' A module-level field holds one shared EventModel instance.
Namespace EventModel

    <Serializable()> _
    Public Delegate Sub EventModelEventHandler(ByVal Sender As Object, ByVal e As EventModelEventArgs)

    <Serializable()> _
    Public Class EventModelEventArgs
        Inherits System.EventArgs
        Public ReadOnly EventType As Events
        Public ReadOnly Message As String

        Public Sub New(ByVal EventType As Events, ByVal Message As String)
            Me.EventType = EventType
            Me.Message = Message
        End Sub
    End Class

    ''' <summary>
    ''' This module shares its name with the root MainModule but sits in the EventModel namespace,
    ''' so the two are separate modules.
    ''' </summary>
    Friend Module MainModule

        ' This is the main Event Model definition for application.
        Public g_objEventModel As Spotlight.EventModel.EventModel


    End Module

End Namespace
