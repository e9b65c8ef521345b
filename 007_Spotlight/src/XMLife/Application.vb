' Exposes person and institution records as XMLifE-style XML strings. Reading builds a Person or
' Institution party object from a CLID and returns its XML. Creating and updating load the
' caller's XML into a DOM, check that the first OLifE/Party element has the expected Organization
' or Person child, and save it through a party object bound to a new DataTransaction, committing
' on success and rolling back otherwise. A token and trace flag must be set first, by the
' two-argument constructor or by Initialize, and every later call passes them on. Duplicate and
' wrong-code exceptions keep their type, while other exceptions are rewrapped as plain Exceptions
' carrying the original text.
Option Strict On
Option Explicit On

Imports Spotlight.Services
Imports System.Xml
Imports Spotlight.XMLife
Imports Spotlight.Data

Namespace XMLife

	Public Class Application
		Implements XMLife.IApplication
		
		''' <summary>
		''' Assigned only after IsTokenValid accepts it, so it stays Nothing on an instance built
		''' with the parameterless constructor until Initialize succeeds.
		''' </summary>
		Private m_strToken As String
		Private m_blnLogTrace As Boolean

		''' <summary>
		''' Validates before storing anything, so a rejected token throws and no instance is
		''' produced with that token.
		''' </summary>
		Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
			If IsTokenValid(Token) Then
				m_strToken = Token
				Me.LogTrace = LogTrace
			Else
				Throw New System.Exception("Invalid Token: Use UserProfileManager to create a valid Token")
			End If
		End Sub

        Public Sub New()
            'default constructor; call Initialize before use
        End Sub

        ''' <summary>
        ''' Same checks as the token constructor; a later call replaces both the token and the trace
        ''' flag, and a failed call leaves the previous values in place.
        ''' </summary>
        Public Sub Initialize(ByVal Token As String, ByVal LogTrace As Boolean) Implements IApplication.Initialize
            If IsTokenValid(Token) Then
                m_strToken = Token
                Me.LogTrace = LogTrace
            Else
                Throw New System.Exception("Invalid Token: Use UserProfileManager to create a valid Token")
            End If
        End Sub

        Private ReadOnly Property Token() As String
            Get
                Return Me.m_strToken
            End Get
        End Property
		Private Property LogTrace() As Boolean
			Get
				Return Me.m_blnLogTrace
			End Get
			Set(ByVal Value As Boolean)
				Me.m_blnLogTrace = Value
			End Set
		End Property

		''' <summary>
		''' Uses And rather than AndAlso, so all four tests run; a Nothing token throws a
		''' NullReferenceException from Trim instead of returning False.
		''' </summary>
		Private Function IsTokenValid(ByVal Token As String) As Boolean
            ' After trimming, the token must start with "#" and contain no ";", "=" or ":". For
            ' example "  #abc " passes, "#a=b" fails, and "abc" fails.
            Return Token.Trim.StartsWith("#") And Token.Trim.IndexOf(";") = -1 And Token.Trim.IndexOf("=") = -1 And Token.Trim.IndexOf(":") = -1
		End Function

        ''' <summary>
        ''' Any type other than Institution is treated as Person. An empty or whitespace result
        ''' becomes "&lt;OLifE&gt;&lt;/OLifE&gt;", so callers receive a root element even when the
        ''' party produced nothing.
        ''' </summary>
        Private Function GetParty(ByVal TypeOfParty As Enums.PartyType, ByVal CLID As String) As String
            Dim strXMLifeStream As String = ""
            Try
                Dim objParty As IParty
                If TypeOfParty = Enums.PartyType.Institution Then
                    objParty = New XMLife.Institution(Me.Token, CLID, Me.LogTrace)
                Else
                    objParty = New XMLife.Person(Me.Token, CLID, Me.LogTrace)
                End If

                strXMLifeStream = objParty.GetAsXMLifE
                If strXMLifeStream.Trim.Length = 0 Then strXMLifeStream = "<OLifE></OLifE>"
            Catch ex As System.Exception
                ' Rewrapping turns every failure into a plain Exception whose message is the
                ' original exception's full ToString text.
                Throw New System.Exception(ex.ToString)
            End Try
            Return strXMLifeStream
        End Function

        ''' <summary>
        ''' Returns True only when Save succeeds and Commit runs. It returns False without throwing
        ''' when Save fails, or when the XML has no OLifE/Party node, in which case no transaction
        ''' is created at all. Updates always pass False for the duplicates flag.
        ''' </summary>
        Private Function UpdateParty(ByVal TypeOfParty As Enums.PartyType, ByVal XMLifeStream As String) As Boolean
            Dim blnSuccess As Boolean = False
            Dim objTransaction As DataTransaction = Nothing
            Try
                Dim objXMLDocument As New XmlDocument
                ' Clearing the resolver stops LoadXml from fetching external DTDs or entities
                ' referenced in the caller's XML.
                objXMLDocument.XmlResolver = Nothing
                Dim strXMLifeStream As String
                ' Only the update path passes the stream through FixStringForUpdateInDOM before
                ' parsing; CreateParty loads the caller's text unchanged.
                strXMLifeStream = XMLLifeFunctions.FixStringForUpdateInDOM(XMLifeStream)
                objXMLDocument.LoadXml(strXMLifeStream)

                Dim strXPath As String = "OLifE/Party"
                Dim objXMLNodeList As XmlNodeList = objXMLDocument.SelectNodes(strXPath)
                If objXMLNodeList.Count > 0 Then
                    Dim objXMLNode As XmlNode = objXMLNodeList.Item(0)
                    ' IIf returns Object, so Convert.ToString is needed under Option Strict; the
                    ' result is the child element name that the requested party type must have.
                    strXPath = Convert.ToString(IIf(TypeOfParty = Enums.PartyType.Institution, "Organization", "Person"))
                    objXMLNode = objXMLNode.SelectSingleNode(strXPath)
                    If Not objXMLNode Is Nothing Then
                        ' The transaction exists only after the shape checks pass. Failures before
                        ' this line reach the outer handlers with objTransaction still Nothing,
                        ' and that Nothing is what they hand to RollbackTransaction.
                        objTransaction = New DataTransaction(Me.Token, Me.LogTrace)
                        Try
                            Dim objParty As IParty
                            If TypeOfParty = Enums.PartyType.Institution Then
                                ' Only the first Party node is checked for the Organization child,
                                ' but the whole Party node list is handed to the party object.
                                objParty = New Institution(objTransaction, objXMLDocument, objXMLNodeList, False)
                            Else
                                objParty = New Person(objTransaction, objXMLDocument, objXMLNodeList, False)
                            End If
                            If Not objParty Is Nothing Then
                                If objParty.Save Then
                                    objTransaction.Commit()
                                    blnSuccess = True
                                Else
                                    XMLLifeFunctions.RollbackTransaction(objTransaction)
                                End If
                            Else
                                XMLLifeFunctions.RollbackTransaction(objTransaction)
                            End If
                        Catch ex As SpotlightXMLifeDuplicatesException
                            ' After this rollback the rethrown exception also reaches the outer
                            ' handlers, which call RollbackTransaction again with the same
                            ' transaction.
                            XMLLifeFunctions.RollbackTransaction(objTransaction)
                            Throw ex
                        Catch ex As SpotlightXMLifeWrongCodeException
                            XMLLifeFunctions.RollbackTransaction(objTransaction)
                            Throw ex
                        Catch ex As Exception
                            XMLLifeFunctions.RollbackTransaction(objTransaction)
                            blnSuccess = False
                            ' The outer Catch wraps this exception again, so the final message
                            ' contains the original ToString text nested inside a second ToString.
                            Throw New System.Exception(ex.ToString)
                        End Try
                    Else
                        ' The message names the party type that was requested, because this branch
                        ' means the first Party lacks the element for that type.
                        If TypeOfParty = Enums.PartyType.Institution Then
                            Throw New System.Exception("The xml you are trying to use for the operation is incorrect. Please verify it to be of institution type.")
                        Else
                            Throw New System.Exception("The xml you are trying to use for the operation is incorrect. Please verify it to be of person type.")
                        End If
                    End If
                End If
            Catch ex As SpotlightXMLifeDuplicatesException
                XMLLifeFunctions.RollbackTransaction(objTransaction)
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                XMLLifeFunctions.RollbackTransaction(objTransaction)
                Throw ex
            Catch ex As Exception
                XMLLifeFunctions.RollbackTransaction(objTransaction)
                Throw New System.Exception(ex.ToString)
            End Try
            Return blnSuccess
        End Function

        ''' <summary>
        ''' Returns the CLID of the saved party once the transaction has committed. It returns ""
        ''' when Save fails or when the XML has no OLifE/Party node. AllowDuplicates is passed to
        ''' the party object.
        ''' </summary>
        Private Function CreateParty(ByVal TypeOfParty As Enums.PartyType, ByVal XMLifeStream As String, ByVal AllowDuplicates As Boolean) As String
            Dim strCLID As String = ""
            Dim objTransaction As DataTransaction = Nothing
            Try
                Dim objXMLDocument As New XmlDocument
                objXMLDocument.XmlResolver = Nothing
                objXMLDocument.LoadXml(XMLifeStream)

                Dim strXPath As String = "OLifE/Party"
                Dim objXMLNodeList As XmlNodeList = objXMLDocument.SelectNodes(strXPath)
                If objXMLNodeList.Count > 0 Then
                    Dim objXMLNode As XmlNode = objXMLNodeList.Item(0)
                    strXPath = Convert.ToString(IIf(TypeOfParty = Enums.PartyType.Institution, "Organization", "Person"))
                    objXMLNode = objXMLNode.SelectSingleNode(strXPath)
                    If Not objXMLNode Is Nothing Then
                        'create appropriate type of Party, pass to Save function for creation of CLID in tblParty
                        objTransaction = New DataTransaction(Me.Token, Me.LogTrace)
                        Try
                            Dim objParty As IParty
                            If TypeOfParty = Enums.PartyType.Institution Then
                                objParty = New Institution(objTransaction, objXMLDocument, objXMLNodeList, AllowDuplicates)
                            Else
                                objParty = New Person(objTransaction, objXMLDocument, objXMLNodeList, AllowDuplicates)
                            End If
                            If Not objParty Is Nothing Then
                                If objParty.Save Then
                                    objTransaction.Commit()
                                    ' CLID is read after Commit, so a non-empty result means the
                                    ' new party was both saved and committed.
                                    strCLID = objParty.CLID
                                Else
                                    XMLLifeFunctions.RollbackTransaction(objTransaction)
                                End If
                            Else
                                XMLLifeFunctions.RollbackTransaction(objTransaction)
                            End If
                        Catch ex As SpotlightXMLifeDuplicatesException
                            XMLLifeFunctions.RollbackTransaction(objTransaction)
                            Throw ex
                        Catch ex As SpotlightXMLifeWrongCodeException
                            XMLLifeFunctions.RollbackTransaction(objTransaction)
                            Throw ex
                        Catch ex As Exception
                            XMLLifeFunctions.RollbackTransaction(objTransaction)
                            Throw New System.Exception(ex.ToString)
                        End Try
                    Else
                        ' Thrown for both party types whenever the expected Organization or Person
                        ' child is missing.
                        Throw New System.Exception("You are trying to creating a person by supplying it an instituion.")
                    End If
                End If

            Catch ex As SpotlightXMLifeDuplicatesException
                XMLLifeFunctions.RollbackTransaction(objTransaction)
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                XMLLifeFunctions.RollbackTransaction(objTransaction)
                Throw ex
            Catch ex As Exception
                XMLLifeFunctions.RollbackTransaction(objTransaction)
                Throw New System.Exception(ex.ToString)
            End Try
            Return strCLID
        End Function

#Region " IApplication "

        ''' <summary>
        ''' Uses a fixed party type. GetParty already rewraps its errors, so this second rewrap
        ''' nests the ToString text once more.
        ''' </summary>
        Public Function GetPerson(ByVal CLID As String) As String Implements IApplication.GetPerson
            Dim strXMLifeStream As String = ""
            Try
                strXMLifeStream = GetParty(Enums.PartyType.Person, CLID)
            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString)
            End Try
            Return strXMLifeStream
        End Function

        Public Function GetInstitution(ByVal CLID As String) As String Implements IApplication.GetInstitution
            Dim strXMLifeStream As String = ""
            Try
                strXMLifeStream = GetParty(Enums.PartyType.Institution, CLID)
            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString)
            End Try
            Return strXMLifeStream
        End Function

        ''' <summary>
        ''' The two Spotlight exception types pass through unchanged, so callers can catch
        ''' duplicates and wrong codes by type; an empty result means nothing was committed.
        ''' </summary>
        Public Function CreatePerson(ByVal XMLifeStream As String, ByVal AllowDuplicates As Boolean) As String Implements IApplication.CreatePerson
            Dim strCLID As String = ""
            Try
                strCLID = CreateParty(Enums.PartyType.Person, XMLifeStream, AllowDuplicates)
            Catch ex As SpotlightXMLifeDuplicatesException
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString)
            End Try
            Return strCLID
        End Function

        Public Function CreateInstitution(ByVal XMLifeStream As String, ByVal AllowDuplicates As Boolean) As String Implements IApplication.CreateInstitution
            Dim strCLID As String = ""
            Try
                strCLID = CreateParty(Enums.PartyType.Institution, XMLifeStream, AllowDuplicates)
            Catch ex As SpotlightXMLifeDuplicatesException
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString)
            End Try
            Return strCLID
        End Function

        ''' <summary>
        ''' False means Save reported failure or the XML had no Party element; nothing is committed
        ''' in either case.
        ''' </summary>
        Public Function UpdatePerson(ByVal XMLifeStream As String) As Boolean Implements IApplication.UpdatePerson
            Dim blnSuccess As Boolean = False
            Try
                blnSuccess = UpdateParty(Enums.PartyType.Person, XMLifeStream)
            Catch ex As SpotlightXMLifeDuplicatesException
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString)
            End Try
            Return blnSuccess
        End Function

        Public Function UpdateInstitution(ByVal XMLifeStream As String) As Boolean Implements IApplication.UpdateInstitution
            Dim blnSuccess As Boolean = False
            Try
                blnSuccess = UpdateParty(Enums.PartyType.Institution, XMLifeStream)
            Catch ex As SpotlightXMLifeDuplicatesException
                Throw ex
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As System.Exception
                Throw New System.Exception(ex.ToString)
            End Try
            Return blnSuccess
        End Function

#End Region

    End Class

End Namespace
