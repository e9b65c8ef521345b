' Reads and writes a client's telephone and e-mail entries as XMLifE Phone and EMailAddress
' elements. WriteXMLifE walks the client's Phones collection and sends each entry to the phone or
' e-mail writer according to its type ID. SetProperties reads one kind of element from the party
' node given to the constructor. On insert it adds a new entry per element; on update it matches
' entries by id and adds those it cannot match. The constructor chosen decides whether lookups get
' a shared data transaction or only a token.
Option Strict On
Option Explicit On 

Imports System.Collections.Generic
Imports System.Xml

Namespace XMLife
    Friend Class Phones

        'Boiler Plate Code


        Implements Spotlight.Data.IDataTransaction

        Private m_blnLogTrace As Boolean
        Private Property LogTrace() As Boolean
            Get
                Return m_blnLogTrace
            End Get
            Set(ByVal value As Boolean)
                m_blnLogTrace = value
            End Set
        End Property

        Private m_strToken As String
        Private ReadOnly Property Token() As String
            Get
                Return m_strToken
            End Get
        End Property

        Private m_enumClassMode As Enums.ClassMode
        Private ReadOnly Property ClassMode() As Enums.ClassMode
            Get
                Return m_enumClassMode
            End Get
        End Property


        Private m_objXMLPartyNode As XmlNode
        Private Property XMLPartyNode() As XmlNode
            Get
                Return m_objXMLPartyNode
            End Get
            Set(ByVal value As XmlNode)
                m_objXMLPartyNode = value
            End Set
        End Property


        ''' <summary>
        ''' Becomes True only in the transaction constructor.
        ''' </summary>
        Private m_blnUseTransactions As Boolean = False

        Public ReadOnly Property UseTransactions() As Boolean Implements Spotlight.Data.IDataTransaction.UseTransactions
            Get
                Return m_blnUseTransactions
            End Get
        End Property


        Private m_objDataTransaction As Spotlight.Data.DataTransaction

        ''' <summary>
        ''' Returns Nothing after the token constructor, so the lookup helpers in SetPhoneProperties
        ''' then receive Nothing for the transaction.
        ''' </summary>
        Public ReadOnly Property DataTransaction() As Spotlight.Data.DataTransaction Implements Spotlight.Data.IDataTransaction.DataTransaction
            Get
                If UseTransactions Then
                    Return m_objDataTransaction
                Else
                    Return Nothing
                End If
            End Get
        End Property


        ''' <summary>
        ''' Token-based setup: no transaction is kept, and the token and trace flag come straight
        ''' from the caller.
        ''' </summary>
        Public Sub New(ByVal Token As String, _
                       ByVal ClassMode As Enums.ClassMode, _
                       ByVal XMLPartyNode As XmlNode, _
                       ByVal LogTrace As Boolean)

            MyBase.New()

            m_strToken = Token
            m_enumClassMode = ClassMode
            m_objXMLPartyNode = XMLPartyNode
            m_blnLogTrace = LogTrace

        End Sub

        Public Sub New(ByVal DataTransaction As Data.DataTransaction, _
                       ByVal ClassMode As Enums.ClassMode, _
                       ByVal XMLPartyNode As XmlNode)

            MyBase.New()

            ' Must precede the reads of Me.DataTransaction below. The property returns Nothing
            ' while this flag is False, and reading Token from Nothing would throw.
            m_blnUseTransactions = True

            m_objDataTransaction = DataTransaction
            m_enumClassMode = ClassMode
            m_objXMLPartyNode = XMLPartyNode

            m_strToken = Me.DataTransaction.Token
            m_blnLogTrace = Me.DataTransaction.LogTrace

        End Sub

        'End of Boiler Plate Code


        'Implementation for XMLifE (Octet III) Conversion

        'Write-outs

        Private Sub WritePhoneXMLifE(ByVal Phone As ClientServices.Client.Phone, _
                                     ByRef XMLifEWriter As XmlTextWriter)

            Try

                With Phone
                    ' Entries whose type ID renders as blank text produce no element at all.
                    If (.PhoneTypeID.ToString.Trim.Length > 0) Then

                        XMLifEWriter.WriteStartElement("Phone")
                        ' The id carries a Phone_ prefix, which SetProperties strips when matching
                        ' on update; for example, Phone_42 becomes 42.
                        XMLifEWriter.WriteAttributeString("id", "Phone_" & .ClientPhoneID)

                        XMLLifeFunctions.WriteXMLifE_TC(XMLifEWriter, Token, LogTrace, "PhoneTypeCode", "TL_PhoneType", .PhoneTypeID.ToString)

                        XMLLifeFunctions.WriteXMLifE_PhoneCountryCode(XMLifEWriter, Token, LogTrace, "CountryCode", .CountryID)

                        XMLifEWriter.WriteElementString("AreaCode", .PhoneCode)
                        XMLifEWriter.WriteElementString("DialNumber", .PhoneNo)

                        XMLifEWriter.WriteEndElement()

                    End If
                End With

            Catch exSL As SpotlightXMLifeWrongCodeException

                Throw exSL

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            End Try

        End Sub

        Private Sub WriteEMailXMLifE(ByVal Phone As ClientServices.Client.Phone, _
                                     ByRef XMLifeWriter As XmlTextWriter)

            Try

                With Phone
                    If (.PhoneTypeID.ToString.Trim.Length > 0) Then

                        XMLifeWriter.WriteStartElement("EMailAddress")
                        ' E-mail ids are the bare ClientPhoneID with no prefix. The update match
                        ' still works because removing Phone_ leaves a bare id unchanged.
                        XMLifeWriter.WriteAttributeString("id", .ClientPhoneID)

                        ' E-mail uses the same TL_PhoneType list as phones, written under the
                        ' EMailType element.
                        XMLLifeFunctions.WriteXMLifE_TC(XMLifeWriter, Token, LogTrace, "EMailType", "TL_PhoneType", .PhoneTypeID.ToString)

                        ' The address itself lives in PhoneNo, the same field that holds a dial
                        ' number for phones.
                        XMLifeWriter.WriteElementString("AddrLine", .PhoneNo)

                        XMLifeWriter.WriteEndElement()

                    End If
                End With

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            End Try

        End Sub


        'Read-ins

        Private Function SetPhoneProperties(ByVal TypeOfPhone As Enums.PhoneType, _
                                            ByRef Phone As ClientServices.Client.Phone, _
                                            ByVal XMLNode As XmlNode) As Boolean

            ' Fills one Phone from one XML node according to TypeOfPhone. Absent elements leave
            ' their field unchanged, and a TypeOfPhone outside the two cases changes nothing but
            ' still returns True.
            Dim blnReturn As Boolean = False

            Try

                With Phone

                    Select Case TypeOfPhone
                        Case Enums.PhoneType.Email

                            'EMail Type Code
                            If XMLLifeFunctions.HasElement(XMLNode, "EMailType", "tc") Then

                                ' The type code is resolved against the Email Type list through
                                ' DataTransaction, which is Nothing in token mode.
                                XMLLifeFunctions.SetValue(.PhoneTypeID, _
                                                          DataTransaction, _
                                                          XMLNode, _
                                                          "EMailType", "tc", "Email Type")

                            End If

                            'EMail Address Line
                            If XMLLifeFunctions.HasElement(XMLNode, "AddrLine") Then

                                XMLLifeFunctions.SetValue(.PhoneNo, _
                                                          XMLNode, _
                                                          "AddrLine")

                            End If

                        Case Enums.PhoneType.Phone

                            'Phone Type Code
                            If XMLLifeFunctions.HasElement(XMLNode, "PhoneTypeCode", "tc") Then

                                XMLLifeFunctions.SetValue(.PhoneTypeID, _
                                                         DataTransaction, _
                                                         XMLNode, _
                                                         "PhoneTypeCode", "tc", "Phone Type")

                            End If

                            'Phone Country Code
                            If XMLLifeFunctions.HasElement(XMLNode, "CountryCode") Then

                                ' The country comes from the telephone country code element rather
                                ' than a tc attribute. It is the counterpart of the CountryCode
                                ' written by WritePhoneXMLifE.
                                XMLLifeFunctions.SetCountryGUIDFromTelephoneCode(.CountryID, _
                                                         DataTransaction, _
                                                         XMLNode, _
                                                         "CountryCode")

                            End If

                            'Phone Code Line
                            If XMLLifeFunctions.HasElement(XMLNode, "AreaCode") Then

                                XMLLifeFunctions.SetValue(.PhoneCode, _
                                                         XMLNode, _
                                                         "AreaCode")

                            End If

                            'Phone Number Line
                            If XMLLifeFunctions.HasElement(XMLNode, "DialNumber") Then

                                XMLLifeFunctions.SetValue(.PhoneNo, _
                                                         XMLNode, _
                                                         "DialNumber")

                            End If

                    End Select

                End With

                ' Reached only when nothing threw, so the function returns True or throws.
                blnReturn = True

            Catch exSL As SpotlightXMLifeWrongCodeException

                ' Coded-value errors pass through unchanged so callers can catch their type. All
                ' others are wrapped in a plain Exception carrying the original text.
                Throw exSL

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            End Try

            Return blnReturn

        End Function


        'Final functions

        Public Sub WriteXMLifE(ByVal Client As ClientServices.Client.Client, _
                               ByRef XMLifEWriter As XmlTextWriter)

            Try

                ' Each entry goes to exactly one writer. A type ID equal to the Email enum value
                ' yields EMailAddress, and every other value yields Phone.
                For Each Phone As ClientServices.Client.Phone In Client.Phones

                    With Phone

                        Select Case .PhoneTypeID

                            Case Enums.PhoneType.Email

                                WriteEMailXMLifE(Phone, XMLifEWriter)

                            Case Else

                                WritePhoneXMLifE(Phone, XMLifEWriter)

                        End Select

                    End With

                Next

            Catch exSL As SpotlightXMLifeWrongCodeException

                Throw exSL

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            Finally

                ' Client is passed ByVal, so this clears only the local reference; the caller's
                ' variable is untouched.
                Client = Nothing

            End Try

        End Sub

        ''' <summary>
        ''' TypeOfPhone picks which element name is read, so loading both phones and e-mails takes
        ''' one call per kind.
        ''' </summary>
        Public Function SetProperties(ByRef Client As ClientServices.Client.Client, _
                                      ByVal TypeOfPhone As Enums.PhoneType) As Boolean

            Dim blnReturn As Boolean = False

            Dim blnRetValue As Boolean = False

            Dim strThisId As String = ""
            Dim XMLPhoneNodes As XmlNodeList
            Dim XMLPhoneNode As XmlNode

            Dim CurrentPhone As ClientServices.Client.Phone
            Dim IDNode As XmlNode

            Dim blnRecordFound As Boolean = False


            Try

                With Client

                    'Read out all Phones Child Node list
                    Select Case TypeOfPhone

                        Case Enums.PhoneType.Email
                            ' Selects direct EMailAddress children of the party node only; deeper
                            ' descendants are not matched.
                            XMLPhoneNodes = XMLPartyNode.SelectNodes("EMailAddress")

                        Case Enums.PhoneType.Phone
                            XMLPhoneNodes = XMLPartyNode.SelectNodes("Phone")

                    End Select


                    'Loop through Child Node List as ordinary Nodes
                    For Each XMLPhoneNode In XMLPhoneNodes

                        'If we are inserting Client, then add Email/Phones from XML to Client
                        If (ClassMode = Enums.ClassMode.Insert) Then

                            ' On insert every node becomes a new entry from CreatePhone, without
                            ' comparing ids against existing phones.
                            CurrentPhone = .Phones.CreatePhone

                            blnRetValue = SetPhoneProperties(TypeOfPhone, CurrentPhone, XMLPhoneNode)

                            If Not (blnRetValue) Then
                                Exit For
                            End If

                            'otherwise the ClassMode should be a Update Mode
                        Else

                            ' Reset for each XML node so a match found for the previous node is
                            ' not carried over.
                            blnRecordFound = False

                            'So we loop through the Client Emails/Phones
                            For Each CurrentPhone In .Phones

                                'And we extract the id attribute
                                IDNode = XMLPhoneNode.Attributes.GetNamedItem("id")

                                'And look up the Client Email/Phone ID against the XMLifE Email's/Phone's id attribute
                                '(all this assumes the OCTET will be mapped with the same id)
                                If Not (IDNode Is Nothing) Then
                                    ' Strips Phone_ from the XML id and compares the result with
                                    ' ClientPhoneID as text, so Phone_42 and 42 both match ID 42.
                                    ' A node without an id never matches.
                                    If (CurrentPhone.ClientPhoneID = IDNode.InnerXml.Replace("Phone_", "")) Then
                                        blnRecordFound = True
                                        Exit For
                                    End If
                                End If


                            Next

                            ' Unmatched nodes, including those without an id, become new entries,
                            ' so an update can add phones, and this method never removes any.
                            If (blnRecordFound) Then
                                blnRetValue = SetPhoneProperties(TypeOfPhone, CurrentPhone, XMLPhoneNode)

                            Else
                                CurrentPhone = .Phones.CreatePhone
                                blnRetValue = SetPhoneProperties(TypeOfPhone, CurrentPhone, XMLPhoneNode)

                            End If

                            If Not blnRetValue Then
                                Exit For
                            End If


                        End If

                    Next

                End With

                blnReturn = True


            Catch exSL As SpotlightXMLifeWrongCodeException

                Throw exSL

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            Finally

                ' Clears the local references whether the loop finished or threw.
                CurrentPhone = Nothing
                XMLPhoneNodes = Nothing
                XMLPhoneNode = Nothing
                IDNode = Nothing

            End Try

            Return blnReturn

        End Function

        'End of Implementation for XMLifE (Octet III) Conversion


    End Class
End Namespace
