Option Explicit On 
Option Strict On 

Namespace Drawing
    ''' <summary>
    ''' Shared helpers that turn an Icon into a Bitmap or a Bitmap into an Icon.
    ''' </summary>
    Public NotInheritable Class ImageConverter

        Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

#Region "Static Methods"

        ''' <summary>
        ''' Converts an object to a bitmap object
        ''' </summary>
        ''' <param name="Sender">Object invoking this method</param>
        ''' <returns>A bitmap object</returns>
        ''' <remarks>
        ''' You can use this method to take objects of type icon and convert
        ''' them to a bitmap class, or simply change the object reference to a bitmap
        ''' if that type of object is passed.
        ''' </remarks>
        Public Overloads Shared Function GetBitmapFromObject(ByVal Sender As Object) As Bitmap

            Dim objBitmap As Bitmap = Nothing

            Try
                ' Any other type, or Nothing, returns Nothing without throwing.
                If TypeOf Sender Is Icon Then
                    Dim objIcon As Icon = DirectCast(Sender, Icon)
                    ' ToBitmap builds a new Bitmap; the Icon passed in is left as it is.
                    objBitmap = objIcon.ToBitmap
                ElseIf TypeOf Sender Is Bitmap Then
                    ' The same instance is returned, not a copy, so disposing either reference
                    ' disposes both.
                    objBitmap = DirectCast(Sender, Bitmap)
                End If
            Catch e As System.Exception
                Throw New System.Exception(e.ToString)
            End Try

            Return objBitmap

        End Function

        ''' <summary>
        ''' Converts an object to an icon object
        ''' </summary>
        ''' <param name="Sender">Object invoking this method</param>
        ''' <returns>An icon object</returns>
        ''' <remarks>
        ''' You can use this method to take objects of type bitmap and convert
        ''' them to a icon class, or simply change the object reference to a icon
        ''' if that type of object is passed.
        ''' </remarks>
        Public Overloads Shared Function GetIconFromObject(ByVal Sender As Object) As Icon

            Dim objIcon As Icon = Nothing

            Try
                If TypeOf Sender Is Bitmap Then
                    Dim objBitmap As Bitmap = DirectCast(Sender, Bitmap)
                    ' The Icon is built from an unmanaged icon handle that GetHicon creates from
                    ' the bitmap.
                    Dim hIcon As IntPtr = objBitmap.GetHicon
                    Try
                        Using objTemp As Icon = Icon.FromHandle(hIcon)
                            objIcon = DirectCast(objTemp.Clone, Icon)
                        End Using
                    Finally
                        DestroyIcon(hIcon)
                    End Try
                ElseIf TypeOf Sender Is Icon Then
                    ' The same Icon instance comes back, not a copy.
                    objIcon = DirectCast(Sender, Icon)
                End If
            Catch e As System.Exception
                Throw New System.Exception(e.ToString)
            End Try

            Return objIcon

        End Function

#End Region

    End Class
End Namespace
