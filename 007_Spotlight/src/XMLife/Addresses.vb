' Maps address data between XMLife XML and a client's address collection, in both directions.
' SetProperties reads each Address child of the stored party node and hands it to
' SetAddressProperties. In Insert mode every node becomes a new address. In any other mode a node
' is matched to an existing address by its id, then amended or added. WriteXMLifE does the
' reverse, writing one Address element per client address that has a type. There are two
' constructors: one takes a token and trace flag and uses no transaction; the other takes a
' DataTransaction and draws the token and flag from it.
Imports System.Xml
Imports Spotlight.ClientServices
Imports Spotlight.ClientServicesConstants
Imports Spotlight.Enums.FirmEnums
Imports Spotlight.Enums.GeneralEnums
Imports Spotlight.Data.SQLFunctions
Imports Spotlight.Data
Imports Spotlight.BusinessEnums

Namespace XMLife

    Friend Class Addresses
        Implements Spotlight.Data.IDataTransaction

        ''' <summary>
        ''' Trace flag passed on to the XMLife write helpers.
        ''' </summary>
        Private m_blnLogTrace As Boolean
        Private m_strToken As String
        ''' <summary>
        ''' Party element whose Address children SetProperties reads.
        ''' </summary>
        Private m_objXMLPartyNode As System.Xml.XmlNode
        ''' <summary>
        ''' Decides in SetProperties whether every node is treated as new (Insert) or first matched
        ''' against existing addresses.
        ''' </summary>
        Private m_enumClassMode As Enums.ClassMode

        Private ReadOnly Property Token() As String
            Get
                Return m_strToken
            End Get
        End Property

        Private ReadOnly Property ClassMode() As Enums.ClassMode
            Get
                Return m_enumClassMode
            End Get
        End Property

        Private Property LogTrace() As Boolean
            Get
                Return m_blnLogTrace
            End Get
            Set(ByVal Value As Boolean)
                m_blnLogTrace = Value
            End Set
        End Property

        Private Property XMLPartyNode() As System.Xml.XmlNode
            Get
                Return m_objXMLPartyNode
            End Get
            Set(ByVal Value As System.Xml.XmlNode)
                m_objXMLPartyNode = Value
            End Set
        End Property

        ''' <summary>
        ''' Copies each XMLife element that is present under XMLNode onto Address; a property whose
        ''' element is absent keeps its current value. It returns True or throws, and never returns
        ''' False.
        ''' </summary>
        Private Function SetAddressProperties(ByRef Address As Spotlight.ClientServices.Client.Address, ByVal XMLNode As XmlNode) As Boolean
            Dim blnResult As Boolean = False
            Dim strPropertyValue As String
            Dim intPropertyValue As Integer
            Dim blnPropertyValue As Boolean
            Try
                With Address
                    ' The type code is read from the element's tc attribute. DataTransaction is
                    ' Nothing unless the transaction constructor was used, and the label names the
                    ' field for the helper.
                    If HasElement(XMLNode, "AddressTypeCode", "tc") Then
                        ' The current value is loaded first so the helper receives it, and the
                        ' local is then assigned back to the property.
                        intPropertyValue = .AddressTypeID
                        SetValue(intPropertyValue, Me.DataTransaction, XMLNode, "AddressTypeCode", "tc", "Address Type")
                        .AddressTypeID = intPropertyValue
                    End If
                    If HasElement(XMLNode, "Line1") Then
                        strPropertyValue = .Line1
                        SetValue(strPropertyValue, XMLNode, "Line1")
                        .Line1 = strPropertyValue
                    End If
                    If HasElement(XMLNode, "Line2") Then
                        strPropertyValue = .Line2
                        SetValue(strPropertyValue, XMLNode, "Line2")
                        .Line2 = strPropertyValue
                    End If
                    If HasElement(XMLNode, "Line3") Then
                        strPropertyValue = .Line3
                        SetValue(strPropertyValue, XMLNode, "Line3")
                        .Line3 = strPropertyValue
                    End If
                    ' The XMLife City element is stored in Suburb.
                    If HasElement(XMLNode, "City") Then
                        strPropertyValue = .Suburb
                        SetValue(strPropertyValue, XMLNode, "City")
                        .Suburb = strPropertyValue
                    End If
                    If HasElement(XMLNode, "Zip") Then
                        strPropertyValue = .PostalCode
                        SetValue(strPropertyValue, XMLNode, "Zip")
                        .PostalCode = strPropertyValue
                    End If
                    ' The country code is turned into a country ID string by
                    ' SetCountryGUIDFromAddressCode, not copied as is.
                    If HasElement(XMLNode, "AddressCountryTC", "tc") Then
                        strPropertyValue = .CountryID
                        SetCountryGUIDFromAddressCode(strPropertyValue, Me.DataTransaction, XMLNode, "AddressCountryTC", "tc")
                        .CountryID = strPropertyValue
                    End If
                    ' PrefAddr is stored in MailMerge.
                    If HasElement(XMLNode, "PrefAddr") Then
                        blnPropertyValue = .MailMerge
                        SetValue(blnPropertyValue, XMLNode, "PrefAddr")
                        .MailMerge = blnPropertyValue
                    End If
                    blnResult = True
                End With 'Address
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return blnResult
        End Function

        ''' <summary>
        ''' Writes one Address element per client address in collection order. Each element holds a
        ''' type code, three address lines, an empty Line4, City, country and Zip. MailMerge is not
        ''' written.
        ''' </summary>
        Public Sub WriteXMLifE(ByVal Client As Spotlight.ClientServices.Client.Client, ByRef XMLifeWriter As System.Xml.XmlTextWriter)
            Try
                For Each Address As Spotlight.ClientServices.Client.Address In Client.Addresses
                    With Address
                        ' An address whose type ID prints as blank after trimming is skipped
                        ' entirely.
                        If .AddressTypeID.ToString.Trim.Length > 0 Then
                            'Only add the address if the type is not blank.
                            XMLifeWriter.WriteStartElement("Address")
                            ' The id is "Address_" followed by AddressID. SetProperties strips
                            ' this same prefix when matching, so both places must use the same
                            ' prefix.
                            XMLifeWriter.WriteAttributeString("id", "Address_" & .AddressID)
                            ' The type ID is written as a tc code through the TL_AddType list.
                            WriteXMLifE_TC(XMLifeWriter, Me.Token, Me.LogTrace, "AddressTypeCode", "TL_AddType", .AddressTypeID.ToString)
                            XMLifeWriter.WriteElementString("Line1", .Line1)
                            XMLifeWriter.WriteElementString("Line2", .Line2)
                            XMLifeWriter.WriteElementString("Line3", .Line3)
                            XMLifeWriter.WriteElementString("Line4", "")
                            XMLifeWriter.WriteElementString("City", .Suburb)
                            WriteXMLifE_AddressCountryCode(XMLifeWriter, Me.Token, Me.LogTrace, "AddressCountryTC", .CountryID)
                            XMLifeWriter.WriteElementString("Zip", .PostalCode)
                            XMLifeWriter.WriteEndElement()
                        End If
                    End With 'Address
                Next

            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Applies every Address node under the party node to Client.Addresses. It returns True
        ''' once the loop ends without an exception, including when there are no Address nodes; the
        ''' per-node blnResult is not what is returned.
        ''' </summary>
        Public Function SetProperties(ByRef Client As Spotlight.ClientServices.Client.Client) As Boolean
            Dim blnResult As Boolean = False
            Dim blnFound As Boolean = False
            Dim blnEffected As Boolean = False
            Dim Address As Spotlight.ClientServices.Client.Address = Nothing
            Dim nlsAddresses As XmlNodeList = Nothing
            Dim nodAddress As XmlNode = Nothing
            Dim nodAddressIDAttribute As XmlNode = Nothing
            'Get address details if attached
            Try
                With Client
                    ' A relative XPath, so only direct Address children of the party node are
                    ' read.
                    nlsAddresses = Me.XMLPartyNode.SelectNodes("Address")
                    For Each nodAddress In nlsAddresses
                        If Me.ClassMode = Enums.ClassMode.Insert Then
                            ' Insert mode skips id matching, so a node carrying an id still
                            ' creates a new address.
                            Address = .Addresses.CreateAddress
                            blnResult = SetAddressProperties(Address, nodAddress)
                            If Not blnResult Then
                                Exit For
                            End If
                        Else
                            blnFound = False
                            ' The search is linear. After Exit For, the loop variable Address
                            ' still holds the matched item, and the amend branch relies on this.
                            For Each Address In .Addresses
                                nodAddressIDAttribute = nodAddress.Attributes.GetNamedItem("id")
                                If Not nodAddressIDAttribute Is Nothing Then
                                    ' For example, id="Address_42" becomes "42" and is compared
                                    ' with AddressID. A node with no id attribute never matches
                                    ' and is added as a new address.
                                    If Address.AddressID = nodAddressIDAttribute.InnerXml.Replace("Address_", "") Then
                                        blnFound = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If blnFound Then
                                'Amend the address
                                blnResult = SetAddressProperties(Address, nodAddress)
                            Else
                                'Add the address
                                Address = .Addresses.CreateAddress
                                blnResult = SetAddressProperties(Address, nodAddress)
                            End If
                            ' This stops processing the remaining nodes on the first failure. With
                            ' the current SetAddressProperties, failure arrives as an exception
                            ' rather than as False.
                            If Not blnResult Then
                                Exit For
                            End If
                        End If
                    Next 'Address
                End With 'Client
                blnEffected = True
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                Address = Nothing
                nlsAddresses = Nothing
                nodAddress = Nothing
                nodAddressIDAttribute = Nothing
            End Try
            Return blnEffected
        End Function

        ''' <summary>
        ''' UseTransactions stays False here, so DataTransaction returns Nothing and the SetValue
        ''' helpers receive no transaction.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal ClassMode As Enums.ClassMode, ByVal XMLPartyNode As System.Xml.XmlNode, ByVal LogTrace As Boolean)
            Me.m_strToken = Token
            Me.m_enumClassMode = ClassMode
            Me.m_objXMLPartyNode = XMLPartyNode
            Me.m_blnLogTrace = LogTrace
        End Sub

#Region "                                        IDataTransactions Interface"

        Private m_blnUseTransactions As Boolean = False

        Public ReadOnly Property UseTransactions() As Boolean Implements Data.IDataTransaction.UseTransactions
            Get
                Return m_blnUseTransactions
            End Get
        End Property

        Private m_objDataTransaction As Data.DataTransaction
        ''' <summary>
        ''' Returns the stored transaction only when the transaction constructor set
        ''' UseTransactions; otherwise it returns Nothing.
        ''' </summary>
        Public ReadOnly Property DataTransaction() As Data.DataTransaction Implements Data.IDataTransaction.DataTransaction
            Get
                If UseTransactions Then
                    Return m_objDataTransaction
                Else
                    Return Nothing
                End If

            End Get
        End Property

        Public Sub New(ByVal DataTransaction As Data.DataTransaction, ByVal ClassMode As Enums.ClassMode, ByVal XMLPartyNode As System.Xml.XmlNode)
            ' This must come before the Token and LogTrace lines below. They read through the
            ' DataTransaction property, which returns Nothing until UseTransactions is True.
            Me.m_blnUseTransactions = True
            Me.m_objDataTransaction = DataTransaction
            Me.m_enumClassMode = ClassMode
            Me.m_objXMLPartyNode = XMLPartyNode
            Me.m_strToken = Me.DataTransaction.Token
            Me.m_blnLogTrace = Me.DataTransaction.LogTrace
        End Sub

#End Region

    End Class

End Namespace
