Namespace EventModel
''' <summary>
''' The notifications shared by the whole program: CallEvent raises NotificationEvent, and the
''' controllers that handle it log the trace and error messages or follow the changes.
''' </summary>
Public Class EventModel
    Public Event NotificationEvent As EventModelEventHandler

    Public Sub CallEvent(ByVal EventType As Events, ByVal Sender As Object, ByVal Message As String)
        RaiseEvent NotificationEvent(Sender, New EventModelEventArgs(EventType, Message))
    End Sub
End Class

Public Class EventMonitor
    Public Function GetEventModel() As EventModel

        '=======================================================
        'Create the shared event model on first use
        '=======================================================
        If MainModule.g_objEventModel Is Nothing Then

            MainModule.g_objEventModel = New EventModel

        End If

        Return MainModule.g_objEventModel

    End Function
End Class

Public Class EventModelFunctions
    Public Shared Function InitializeReferenceToEventModel() As EventModel

        '=======================================================
        'Get Event Model Reference
        '=======================================================
        Dim objEventMonitor As New EventMonitor
        Dim objEventModel As EventModel = objEventMonitor.GetEventModel
        objEventMonitor = Nothing

        '=======================================================
        'Return component reference
        '=======================================================
        Return objEventModel

    End Function
End Class
End Namespace
