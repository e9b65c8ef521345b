Option Explicit On
Option Compare Binary

Imports System.Resources

Namespace Resources

	''' Summary of ResourceMananger.
	Public NotInheritable Class ResourceMananger

		''' Summary of ResourceManager.GetResourceObject.
		Public Overloads Shared Function GetResourceObject(ByVal ResourceFileName As String, ByVal Name As String) As Object

            Dim ResourceObject As Object = Nothing
            Dim ResourceSetObject As ResourceSet = Nothing

			Try
                ' ResourceFileName is the path of a compiled .resources file. It is opened and
                ' read on every call; nothing is cached between calls.
                ResourceSetObject = New ResourceSet(ResourceFileName)
                If Not (ResourceSetObject Is Nothing) Then
                    ' GetObject returns Nothing when Name is absent, and its lookup is
                    ' case-sensitive.
                    ResourceObject = ResourceSetObject.GetObject(Name)
                End If
            Catch SystemException As System.Exception
                ' Callers receive a System.Exception carrying the original ToString. GetString,
                ' GetBitmap and GetIcon wrap it again, so their messages hold nested exception
                ' text.
                Throw New System.Exception(SystemException.ToString)
            Finally
                ' The value is fetched before the set is disposed, so the returned object remains
                ' usable afterwards.
                If ResourceSetObject IsNot Nothing Then ResourceSetObject.Dispose()
                ResourceSetObject = Nothing
            End Try

            Return ResourceObject
        End Function

		''' Summary of ResourceMananger.GetString.
		Public Overloads Shared Function GetString(ByVal ResourceFileName As String, ByVal Name As String) As String

			Dim ReturnString As String = Nothing

			Try

				Dim ResourceObject As Object = GetResourceObject(ResourceFileName, Name)

				' Only string entries are returned, trimmed. A missing entry, or one of another
				' type, gives Nothing.
				If TypeOf (ResourceObject) Is String Then
                    If ResourceObject IsNot Nothing Then
                        ' Trim is called late-bound on an Object. This compiles because this file
                        ' does not turn on Option Strict.
                        ReturnString = ResourceObject.Trim.ToString
                    Else
                        ReturnString = ""
                    End If
                End If
			Catch SystemException As System.Exception
				Throw New System.Exception(SystemException.ToString)
			End Try

			Return ReturnString

		End Function

		''' Summary of ResourceMananger.GetBitmap.
		Public Overloads Shared Function GetBitmap(ByVal ResourceFileName As String, ByVal Name As String) As System.Drawing.Bitmap

			Dim BitmapToReturn As System.Drawing.Bitmap = Nothing
            Dim ResourceObject As Object
			Try
                ResourceObject = GetResourceObject(ResourceFileName, Name)
                ' Conversion is handed to Drawing.ImageConverter; a missing entry passes Nothing
                ' to it.
                BitmapToReturn = Drawing.ImageConverter.GetBitmapFromObject(ResourceObject)
            Catch SystemException As System.Exception
                Throw New System.Exception(SystemException.ToString)
            Finally
                ResourceObject = Nothing
            End Try

            Return BitmapToReturn

        End Function

        ''' Summary of ResourceMananger.GetIcon.
        Public Overloads Shared Function GetIcon(ByVal ResourceFileName As String, ByVal Name As String) As System.Drawing.Icon

            Dim IconToReturn As System.Drawing.Icon = Nothing
            Dim ResourceObject As Object
            Try
                ResourceObject = GetResourceObject(ResourceFileName, Name)
                ' Same path as GetBitmap, with the icon conversion in Drawing.ImageConverter.
                IconToReturn = Drawing.ImageConverter.GetIconFromObject(ResourceObject)
            Catch SystemException As System.Exception
                Throw New System.Exception(SystemException.ToString)
            Finally
                ResourceObject = Nothing
            End Try

            Return IconToReturn

        End Function

	End Class
End Namespace
