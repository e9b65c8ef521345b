Option Explicit On 

Imports System
Imports System.threading
Imports Microsoft.VisualBasic
Imports System.Timers


Namespace Diagnostics
    ''' <summary>
    ''' Hands out the one Logger shared through g_objLogger.
    ''' </summary>
    Public NotInheritable Class LoggerMonitor
        ' *----------------------------------------------------------------------
        ' * 7/11/2003 - Added the Message deisplay mode 
        ' * 1 -> 4 and NOT 3, no longer supporting
        ' * a boolean value for Display Mode
        ' *----------------------------------------------------------------------


#Region " Constructors "

        Public Sub New()
        End Sub

#End Region ' Constructors

#Region " Methods "
        ''' <summary>
        ''' Used to get Reference to logger object
        ''' </summary>
        ''' <returns>Returns Logger Object</returns>
        ''' <remarks>
        ''' Use this method to obtain reference to Logger Obejct.
        ''' A new object is created and initialized if no Logger 
        ''' object exists. The new object will be stored in the 
        ''' Logger 'g' Varaible. Return the Reference to the
        ''' callee
        ''' </remarks>
        Public Function GetLogger() As Logger

            ' The Logger is created on first request and starts from a count of 0.
            If g_objLogger Is Nothing Then
                ' * ----------------------------------------------------------------------
                ' * New Object is created because refrence to Logger Object doesn't exist
                ' * ----------------------------------------------------------------------
                g_objLogger = New Spotlight.Diagnostics.Logger
                g_objLogger.Instance = 0
            End If

            ' Every call counts, including the one that creates the Logger, so the first caller
            ' sees Instance 1.
            g_objLogger.Instance = g_objLogger.Instance + 1

            Return g_objLogger

        End Function

#End Region ' Methods

    End Class
End Namespace
