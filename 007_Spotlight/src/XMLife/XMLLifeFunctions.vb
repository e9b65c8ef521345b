' Converts between XMLife (OLife) XML and Spotlight's local lookup data, in both directions. The
' reading helpers take text or an attribute from an XmlNode by XPath and decode escaped
' characters. Where the value is a code, they translate it to a local ID through lookup tables
' queried in the caller's DataTransaction, and an unmapped code raises
' SpotlightXMLifeWrongCodeException. The writing helpers start from local IDs or descriptions,
' look up the OLife code and text with a Token and LogTrace, and emit elements to a caller-owned
' XmlTextWriter, writing nothing when no mapping is found. Most methods rewrap unexpected errors
' into a plain Exception holding the original's full text, while those that raise the wrong-code
' exception rethrow it unchanged so callers can catch it by type.
Namespace XMLife
    ''' <summary>
    ''' Has only Shared members and no fields, so no call order is needed between them. The Set*
    ''' methods hand back their results through ByRef parameters rather than return values.
    ''' </summary>
    Friend Class XMLLifeFunctions

#Region "Public Methods : Element or set and return a value"

        ''' <summary>
        ''' Reports whether XPath, evaluated relative to XMLNode, selects a node; SelectSingleNode
        ''' returns the first match or Nothing. An invalid XPath throws, and the Catch turns it into
        ''' a plain System.Exception whose Message is the original's ToString text, including type
        ''' and stack trace.
        ''' </summary>
        Public Shared Function HasElement(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String) As Boolean
            Dim blnExists As Boolean = False
            Dim XMLSubNode As System.Xml.XmlNode
            Try
                XMLSubNode = XMLNode.SelectSingleNode(XPath)
                blnExists = Not XMLSubNode Is Nothing
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                XMLSubNode = Nothing
            End Try
            Return blnExists
        End Function

        ''' <summary>
        ''' Returns True only when the selected element also has an attribute named AttributeName. A
        ''' missing element returns False before Attributes is read.
        ''' </summary>
        Public Shared Function HasElement(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String) As Boolean
            Dim blnExists As Boolean = False
            Dim XMLSubNode As System.Xml.XmlNode
            Try
                XMLSubNode = XMLNode.SelectSingleNode(XPath)
                If Not XMLSubNode Is Nothing Then
                    XMLSubNode = XMLSubNode.Attributes.GetNamedItem(AttributeName)
                    blnExists = Not XMLSubNode Is Nothing
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                XMLSubNode = Nothing
            End Try
            Return blnExists
        End Function

        ''' <summary>
        ''' Returns the InnerXml of the first selected node, or Nothing when nothing matches, so a
        ''' missing element stays distinguishable from an empty one. InnerXml keeps markup escaped:
        ''' element text a &amp; b comes back as "a &amp;amp; b", which is why the string setters
        ''' decode afterwards.
        ''' </summary>
        Private Shared Function GetNodeValue(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String) As Object
            Dim objValue As Object = Nothing
            Try
                Dim XMLSubNode As System.Xml.XmlNode = XMLNode.SelectSingleNode(XPath)
                If Not XMLSubNode Is Nothing Then objValue = XMLSubNode.InnerXml
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objValue
        End Function

        ''' <summary>
        ''' Attribute form: selects the element, then the named attribute, and returns the
        ''' attribute's InnerXml. The result is Nothing if either the element or the attribute is
        ''' absent.
        ''' </summary>
        Private Shared Function GetNodeValue(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String) As Object
            Dim objValue As Object = Nothing
            Try
                Dim XMLSubNode As System.Xml.XmlNode = XMLNode.SelectSingleNode(XPath)
                If Not XMLSubNode Is Nothing Then
                    XMLSubNode = XMLSubNode.Attributes.GetNamedItem(AttributeName)
                    If Not XMLSubNode Is Nothing Then objValue = XMLSubNode.InnerXml
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return objValue
        End Function

        ''' <summary>
        ''' Collapses the Nothing case to an empty string, so a missing element and an empty one
        ''' both give an empty string.
        ''' </summary>
        Private Shared Function GetStringValue(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String) As String
            Dim sValue As String = ""

            Try
                Dim objValue As Object = GetNodeValue(XMLNode, XPath)
                sValue = CType(IIf(objValue Is Nothing, "", Convert.ToString(objValue)), String)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return sValue
        End Function

        ''' <summary>
        ''' Attribute form; an absent element or absent attribute also yields an empty string.
        ''' </summary>
        Private Shared Function GetStringValue(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String) As String
            Dim sValue As String = ""

            Try
                Dim objValue As Object = GetNodeValue(XMLNode, XPath, AttributeName)
                sValue = CType(IIf(objValue Is Nothing, "", Convert.ToString(objValue)), String)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return sValue
        End Function

        ''' <summary>
        ''' A missing element yields New Date(0), which is Date.MinValue (zero ticks), the same
        ''' sentinel WriteXMLifE_Date treats as no date. Present text is parsed by
        ''' Convert.ToDateTime with the current culture, so empty or unparsable text throws and is
        ''' rewrapped.
        ''' </summary>
        Private Shared Function GetDateTimeValue(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String) As Date
            Dim dtValue As Date = New Date(0)
            Try
                Dim objValue As Object = GetNodeValue(XMLNode, XPath)
                dtValue = CType(IIf(objValue Is Nothing, New Date(0), Convert.ToDateTime(objValue)), Date)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return dtValue
        End Function

        ''' <summary>
        ''' True only when the node text, uppercased, is exactly TRUE. For example, "true" and
        ''' "True" give True, while "1", "yes" or " true " with surrounding spaces give False. A
        ''' missing or blank element leaves the default False.
        ''' </summary>
        Private Shared Function GetBooleanValue(ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String) As Boolean
            Dim value As Boolean = False
            Try
                Dim objValue As Object = GetNodeValue(XMLNode, XPath)
                If objValue IsNot Nothing Then
                    If objValue.trim().length > 0 Then value = CType(IIf(objValue.ToString().ToUpper() = "TRUE", True, False), Boolean)
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return value
        End Function

        ''' <summary>
        ''' Finds the ClientType_ID of the CLIENT row in the client-type lookup. The F0 filter has
        ''' no wildcards, so LIKE has to match the whole value, and only the first matching row is
        ''' used. An empty lookup and a missing CLIENT row both throw, and the outer Catch rewraps
        ''' even these, so callers get a plain Exception whose message contains the inner one.
        ''' </summary>
        Public Shared Function GetClientTypeID(ByVal DataTransaction As Spotlight.Data.DataTransaction) As Integer
            Try
                Dim lookupTool As New Spotlight.ClientServices.Utilities.LookUp(DataTransaction)
                Dim dsLookUp As DataSet = lookupTool.GetLookup(ClientServices.Enums.LookUpType.ClientType, "")
                If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                    Dim dvLookup As DataView = New DataView(dsLookUp.Tables(0))
                    dvLookup.RowFilter = "F0 like 'CLIENT'"
                    If dvLookup.Count = 0 Then
                        Throw New Exception("There is no CLIENT type in your Spotlight Lookup table. Contact your System Administrator.")
                    End If

                    ' Convert.ToInt32 throws on a DBNull ClientType_ID, and that error is
                    ' rewrapped like the others.
                    Return Convert.ToInt32(dvLookup.Item(0).Item("ClientType_ID"))
                Else
                    Throw New Exception("There is no CLIENT type in your Spotlight Lookup table. Contact your System Administrator.")
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString())
            End Try
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Maps a third-party code to a local ID through LookupManager.Lookup under the third-party
        ''' name "OLife", building the Lookup from a token rather than a transaction. The Lookup
        ''' returns -1 when it has no mapping; that becomes SpotlightXMLifeWrongCodeException
        ''' carrying the table and code, and the first Catch passes it on untouched so it escapes
        ''' the generic rewrap.
        ''' </summary>
        Private Shared Function GetSpotlightID(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ThirdPartyLookupTable As String, ByVal ThirdPartyLookupTableID As String) As Integer
            Dim spotlightID As Integer = -1
            Dim oLookupMapping As Spotlight.LookupManager.Lookup
            Dim lngSpotlightID As Integer = -1

            Try
                ' Create the Lookup object.
                oLookupMapping = CType(New Spotlight.LookupManager.Lookup(Token, LogTrace), Spotlight.LookupManager.Lookup)
                If Not oLookupMapping Is Nothing Then
                    'Get the spotlight ID based on the Third Party Lookup Table and Third Party ID.
                    lngSpotlightID = oLookupMapping.GetSpotlightID("OLife", ThirdPartyLookupTable, ThirdPartyLookupTableID)

                    If lngSpotlightID = -1 Then
                        Throw New SpotlightXMLifeWrongCodeException("You are trying to map an Accord ID that is not supported. Please contact your Systems Administrator.", ThirdPartyLookupTable, ThirdPartyLookupTableID)
                    Else
                        spotlightID = lngSpotlightID
                    End If
                End If
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                oLookupMapping = Nothing
            End Try
            Return spotlightID
        End Function

        ''' <summary>
        ''' Reads the code from AttributeName on the element at XPath and maps it through the
        ''' caller's DataTransaction. A missing element, a missing attribute or a whitespace-only
        ''' value returns -1 without a lookup. A non-blank code with no mapping throws
        ''' SpotlightXMLifeWrongCodeException with the table and the code read.
        ''' </summary>
        Private Shared Function GetSpotlightID(ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String, ByVal ThirdPartyLookupTable As String) As Integer
            Dim spotlightID As Integer = -1
            Dim strThirdPartyLookupTableID As String
            Dim oLookupMapping As Spotlight.LookupManager.Lookup
            Dim lngSpotlightID As Integer = -1

            Try
                strThirdPartyLookupTableID = GetStringValue(XMLNode, XPath, AttributeName)
                ' Blank codes stop here, so no Lookup is created and the database is not touched.
                If strThirdPartyLookupTableID.Trim().Length > 0 Then
                    ' Create the Lookup object.
                    oLookupMapping = CType(New Spotlight.LookupManager.Lookup(DataTransaction), Spotlight.LookupManager.Lookup)
                    If Not oLookupMapping Is Nothing Then
                        'Get the spotlight ID based on the Third Party Lookup Table and Third Party ID.
                        lngSpotlightID = oLookupMapping.GetSpotlightID("OLife", ThirdPartyLookupTable, strThirdPartyLookupTableID)

                        If lngSpotlightID = -1 Then
                            Throw New SpotlightXMLifeWrongCodeException("You are trying to map an Accord ID that is not supported. Please contact your Systems Administrator.", ThirdPartyLookupTable, strThirdPartyLookupTableID)
                        Else
                            spotlightID = lngSpotlightID
                        End If
                    End If
                End If
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                oLookupMapping = Nothing
            End Try
            Return spotlightID
        End Function

#End Region

#Region "XML XMLife Generic functions"
        ''' <summary>
        ''' Post-processes the output of Spotlight.Xml.XML.StringToXMLChar. Any numeric references
        ''' for double quote, less-than and greater-than are turned back into literal characters.
        ''' References for the fraction slash and the minus sign become a plain slash and hyphen.
        ''' </summary>
        Public Shared Function FixStringForUpdateInDOM(ByVal RawXML As String) As String
            Dim sXML_ As String = Spotlight.Xml.XML.StringToXMLChar(RawXML)
            sXML_ = sXML_.Replace("&#34;", Chr(34))
            sXML_ = sXML_.Replace("&#60;", Chr(60))
            sXML_ = sXML_.Replace("&#62;", Chr(62))
            sXML_ = sXML_.Replace("&#8260;", Chr(47))
            sXML_ = sXML_.Replace("&#8722;", Chr(45))
            ' Turns &#38;lt; and &#38;gt; into &lt; and &gt;, so these stay as entity text instead
            ' of becoming literal brackets like the &#60; and &#62; replacements above.
            sXML_ = sXML_.Replace("&#38;lt;", "&lt;")
            sXML_ = sXML_.Replace("&#38;gt;", "&gt;")
            Return sXML_
        End Function

        ''' <summary>
        ''' Unescapes amp, lt and gt in place, in that order. Because &amp;amp; is replaced first,
        ''' doubly escaped text is decoded twice: "a &amp;amp;lt; b" becomes "a &amp;lt; b" and then
        ''' "a &lt; b". Whitespace-only values are left as they are; Value must not be Nothing,
        ''' since Trim is called on it.
        ''' </summary>
        Public Shared Sub FixSpecialCharactersInSet(ByRef Value As String)
            If Value.Trim().Length > 0 Then
                Value = Value.Replace("&amp;", "&")
                Value = Value.Replace("&lt;", "<")
                Value = Value.Replace("&gt;", ">")
            End If
        End Sub

        ''' <summary>
        ''' Escapes only &lt; and &gt;, not the ampersand, so "a&lt;b &amp; c" becomes "a&amp;lt;b
        ''' &amp; c". Blank or whitespace-only input is returned unchanged; Value must not be
        ''' Nothing.
        ''' </summary>
        Public Shared Function FixSpecialCharactersInBuild(ByVal Value As String) As String
            If Value.Trim().Length > 0 Then
                Return Value.Replace("<", "&lt;").Replace(">", "&gt;")
            Else
                Return Value
            End If
        End Function

        ''' <summary>
        ''' Reads the element text at XPath into Value in two decoding passes.
        ''' Spotlight.Xml.XML.XMLCharToString runs first, then FixSpecialCharactersInSet handles the
        ''' amp, lt and gt escapes that InnerXml leaves. Value is overwritten even when the element
        ''' is missing.
        ''' </summary>
        Public Shared Sub SetValue(ByRef Value As String, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String)
            Dim sValue As String
            Try
                sValue = GetStringValue(XMLNode, XPath)
                Value = Spotlight.Xml.XML.XMLCharToString(sValue)
                FixSpecialCharactersInSet(Value)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Attribute form of the same two-pass decoding; Value is overwritten even when the element
        ''' or attribute is missing.
        ''' </summary>
        Public Shared Sub SetValue(ByRef Value As String, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String)
            Dim sValue As String
            Try
                sValue = GetStringValue(XMLNode, XPath, AttributeName)
                Value = Spotlight.Xml.XML.XMLCharToString(sValue)
                FixSpecialCharactersInSet(Value)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Overwrites Value with Date.MinValue when the element is missing; parsing follows
        ''' GetDateTimeValue.
        ''' </summary>
        Public Shared Sub SetValue(ByRef Value As DateTime, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String)
            Try
                Value = GetDateTimeValue(XMLNode, XPath)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Overwrites Value with False when the element is missing, blank or not TRUE in some
        ''' letter case.
        ''' </summary>
        Public Shared Sub SetValue(ByRef Value As Boolean, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String)
            Try
                Value = GetBooleanValue(XMLNode, XPath)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Stores the mapped local ID, or -1 when the attribute is absent or blank. An unmapped
        ''' code passes through as SpotlightXMLifeWrongCodeException, and other errors are
        ''' rewrapped.
        ''' </summary>
        Public Shared Sub SetValue(ByRef Value As Long, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String, ByVal ThirdPartyLookupTable As String)
            Try
                Value = CType(GetSpotlightID(DataTransaction, XMLNode, XPath, AttributeName, ThirdPartyLookupTable), Long)
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Integer form of the same mapping, with the same -1 result for a missing code.
        ''' </summary>
        Public Shared Sub SetValue(ByRef Value As Integer, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String, ByVal ThirdPartyLookupTable As String)
            Try
                Value = CType(GetSpotlightID(DataTransaction, XMLNode, XPath, AttributeName, ThirdPartyLookupTable), Integer)
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Resolves a telephone dialling code in the element text to a Country_ID from the country
        ''' lookup and stores it as a string. CountryGUID changes only when a matching row is found.
        ''' A missing element, blank text or an empty lookup leaves it as it was, while a code with
        ''' no matching row throws SpotlightXMLifeWrongCodeException naming the code.
        ''' </summary>
        Public Shared Sub SetCountryGUIDFromTelephoneCode(ByRef CountryGUID As String, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String)
            Dim CountryPhoneCode As String
            Dim lookupTool As Spotlight.ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView
            Try
                If HasElement(XMLNode, XPath) Then
                    CountryPhoneCode = GetStringValue(XMLNode, XPath)
                    If CountryPhoneCode.Trim().Length > 0 Then
                        lookupTool = New Spotlight.ClientServices.Utilities.LookUp(DataTransaction)
                        If Not lookupTool Is Nothing Then
                            dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Country, "")
                            If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                                dvLookup = New DataView(dsLookUp.Tables(0))
                                dvLookup.RowFilter = "TelephoneCode = " & Spotlight.Data.SQLFunctions.PrepareNumForSP(CountryPhoneCode, False)
                                ' When several countries share the dialling code, the first row in
                                ' the view is taken.
                                If dvLookup.Count > 0 Then
                                    CountryGUID = dvLookup.Item(0).Item("Country_ID").ToString()
                                Else
                                    Throw New SpotlightXMLifeWrongCodeException("You are trying to map an Accord ID that is not supported. Please contact your Systems Administrator.", "Phone Country Dial Codes", CountryPhoneCode)
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Takes the code from AttributeName on the element at XPath and matches it against the
        ''' TelephoneCode column of the country lookup. This is the column
        ''' WriteXMLifE_AddressCountryCode writes as tc. It uses the same leave-unchanged and throw
        ''' rules as SetCountryGUIDFromTelephoneCode.
        ''' </summary>
        Public Shared Sub SetCountryGUIDFromAddressCode(ByRef CountryGUID As String, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String)
            Dim CountryCode As String
            Dim lookupTool As Spotlight.ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView
            Try
                If HasElement(XMLNode, XPath) Then
                    CountryCode = GetStringValue(XMLNode, XPath, AttributeName)
                    If CountryCode.Trim().Length > 0 Then
                        lookupTool = New Spotlight.ClientServices.Utilities.LookUp(DataTransaction)
                        If Not lookupTool Is Nothing Then
                            dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Country, "")
                            If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                                dvLookup = New DataView(dsLookUp.Tables(0))
                                dvLookup.RowFilter = "TelephoneCode = " & Spotlight.Data.SQLFunctions.PrepareNumForSP(CountryCode, False)
                                If dvLookup.Count > 0 Then
                                    CountryGUID = dvLookup.Item(0).Item("Country_ID").ToString()
                                Else
                                    Throw New SpotlightXMLifeWrongCodeException("You are trying to map an Accord ID that is not supported. Please contact your Systems Administrator.", "Phone Country Dial Codes", CountryCode)
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Maps a title description to its Title_ID, read as Int32 and widened into PrefixID. The
        ''' text goes into a LIKE filter through PrepareStringForSP, so without wildcards it must
        ''' match the whole F0 value, and the first match wins. Unlike the country setters, an empty
        ''' title lookup throws too, with blank table and code. PrefixID changes only on a match.
        ''' </summary>
        Public Shared Function SetTitleIDFromDescription(ByRef PrefixID As Long, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String)
            Dim strPrefix As String
            Dim lookupTool As Spotlight.ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView
            Try
                If HasElement(XMLNode, XPath) Then
                    strPrefix = GetStringValue(XMLNode, XPath)
                    If strPrefix.Trim().Length > 0 Then
                        lookupTool = New Spotlight.ClientServices.Utilities.LookUp(DataTransaction)
                        If Not lookupTool Is Nothing Then
                            dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Title, "")
                            If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                                dvLookup = New DataView(dsLookUp.Tables(0))
                                dvLookup.RowFilter = "F0 like " & Spotlight.Data.SQLFunctions.PrepareStringForSP(strPrefix)
                                If dvLookup.Count = 0 Then
                                    Throw New SpotlightXMLifeWrongCodeException("You are trying to map an Accord ID that is not supported. Please contact your Systems Administrator.", "Prefix Table", strPrefix)
                                Else
                                    PrefixID = Convert.ToInt32(dvLookup.Item(0).Item("Title_ID"))
                                End If
                            Else
                                'Spotlight lookup table is missing 
                                Throw New SpotlightXMLifeWrongCodeException("Spotlight lookup data missing. Please contact your Systems Administrator.", "", "")
                            End If
                        End If
                    End If
                End If
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Converts an OLife bank account type description to the local F0 text in one query. The
        ''' subselect maps the description through LUM_LookupMapping to a BankAccountType_ID, and
        ''' the outer select reads that row's F0. Single quotes in the description are doubled so
        ''' the value stays one SQL literal.
        ''' </summary>
        Public Shared Function SetBankTypeFromTC(ByRef BankType As String, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String)
            Dim lookupTool As ClientServices.Utilities.LookUp
            Dim strSql As String
            Try
                ' Cleared first, so BankType stays empty when the element is missing, blank or
                ' unmapped.
                BankType = ""
                If HasElement(XMLNode, XPath) Then
                    Dim strBankAccountTypeCode As String = GetStringValue(XMLNode, XPath)
                    If strBankAccountTypeCode.Trim().Length > 0 Then
                        strSql = "Select F0 FROM TL_BankAccountTypes WHERE BankAccountType_ID = (select LocalLookupTableGUID from LUM_LookupMapping where ThirdPartyLookupTable = 'Bank Account Type' and ThirdParty = 'OLife' and  ThirdPartyLookupDescription = '" & strBankAccountTypeCode.Replace("'", "''") & "')"

                        ' GetDataSet reports success as a Boolean and leaves the rows on
                        ' DataTransaction.DataSet, which is read next. On False the method returns
                        ' quietly.
                        If DataTransaction.GetDataSet(CommandType.Text, strSql, Nothing, "") Then
                            If Spotlight.Data.SQLFunctions.HasData(DataTransaction.DataSet, 0) Then
                                BankType = Spotlight.Data.SQLFunctions.GetFieldValue(DataTransaction.DataSet, "F0")

                            End If
                        End If
                    End If
                End If
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                lookupTool = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Maps a bank description to Bank_ID with the same LIKE matching, first-row choice and
        ''' error rules as SetTitleIDFromDescription. TLBankID changes only on a match.
        ''' </summary>
        Public Shared Function SetBankIDFromDescription(ByRef TLBankID As Integer, ByVal DataTransaction As Spotlight.Data.DataTransaction, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String)
            Dim strPrefix As String
            Dim lookupTool As Spotlight.ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView
            Try
                If HasElement(XMLNode, XPath) Then
                    strPrefix = GetStringValue(XMLNode, XPath)
                    If strPrefix.Trim().Length > 0 Then
                        lookupTool = New Spotlight.ClientServices.Utilities.LookUp(DataTransaction)
                        If Not lookupTool Is Nothing Then
                            dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Bank, "")
                            If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                                dvLookup = New DataView(dsLookUp.Tables(0))
                                dvLookup.RowFilter = "F0 like " & Spotlight.Data.SQLFunctions.PrepareStringForSP(strPrefix)


                                If dvLookup.Count = 0 Then
                                    Throw New SpotlightXMLifeWrongCodeException("You are trying to map an Accord ID that is not supported. Please contact your Systems Administrator.", "Prefix Table", strPrefix)

                                Else
                                    TLBankID = Convert.ToInt32(dvLookup.Item(0).Item("Bank_ID"))
                                End If
                            Else
                                'Spotlight lookup table is missing 
                                Throw New SpotlightXMLifeWrongCodeException("Spotlight lookup data missing. Please contact your Systems Administrator.", "", "")
                            End If
                        End If
                    End If
                End If
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Copies the integer value of AttributeName into MarketSegment. It is reset to 0 first, so
        ''' a missing element gives 0. When the element exists, the attribute text must convert to
        ''' Integer: a blank, missing or non-numeric attribute makes CType throw, and that error is
        ''' rewrapped.
        ''' </summary>
        Public Shared Function SetMarketSegmentFromTC(ByRef MarketSegment As Integer, ByVal XMLNode As System.Xml.XmlNode, ByVal XPath As String, ByVal AttributeName As String)
            Try
                MarketSegment = 0
                If HasElement(XMLNode, XPath) Then MarketSegment = CType(GetStringValue(XMLNode, XPath, AttributeName), Integer)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function


#End Region

#Region "XML XMLifE generation methods"

        ''' <summary>
        ''' Writes the date as yyyy-MM-dd, dropping the time. Two sentinel values give an element
        ''' with empty text: Date.MinValue, which GetDateTimeValue returns for a missing element,
        ''' and noon on the first day of year 1. The element itself is written in every case.
        ''' </summary>
        Public Shared Sub WriteXMLifE_Date(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal XMLNodeName As String, ByVal XMLNodeValue As Date)
            Try
                XMLifeWriter.WriteElementString(XMLNodeName, CType(IIf(XMLNodeValue = New Date(1, 1, 1, 12, 0, 0) Or XMLNodeValue = New Date(0), "", Format(XMLNodeValue, "yyyy-MM-dd")), String))
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Translates a local lookup code into its OLife code and description via Get3rdPartyItem.
        ''' It writes an element with the ID in a tc attribute and the description as text. With no
        ''' mapping nothing is written, so the element is absent rather than empty.
        ''' </summary>
        Public Shared Sub WriteXMLifE_TC(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal LocalLookupTable As String, ByVal LocalLookupTableCode As String)
            Try
                Dim oLookupMapping As LookupManager.Lookup
                oLookupMapping = New LookupManager.Lookup(Token, LogTrace)
                If Not oLookupMapping Is Nothing Then
                    Dim ds As DataSet = oLookupMapping.Get3rdPartyItem(LocalLookupTable, LocalLookupTableCode)
                    If Spotlight.Data.SQLFunctions.HasData(ds, 0) Then
                        Dim ThirdPartyLookupID As String = Spotlight.Data.SQLFunctions.GetFieldValue(ds, "ThirdPartyLookupID").ToString()
                        Dim ThirdPartyLookupDescription As String = Spotlight.Data.SQLFunctions.GetFieldValue(ds, "ThirdPartyLookupDescription").ToString()
                        'Build Xml Node for xml
                        XMLifeWriter.WriteStartElement(XMLNodeName)
                        XMLifeWriter.WriteAttributeString("tc", ThirdPartyLookupID)
                        XMLifeWriter.WriteString(CType(IIf(ThirdPartyLookupDescription.Trim().Length = 0, "", ThirdPartyLookupDescription), String))
                        XMLifeWriter.WriteEndElement()
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Finds the country by its Country_ID GUID and writes its TelephoneCode as plain element
        ''' text, skipping the element when the code is blank. It also returns the code, or an empty
        ''' string when the country is not found.
        ''' </summary>
        Public Shared Function WriteXMLifE_PhoneCountryCode(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal CountryID As String) As String
            Dim TelephoneCountryCode As String = ""
            Dim lookupTool As Spotlight.ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView
            Try
                lookupTool = New Spotlight.ClientServices.Utilities.LookUp(Token, LogTrace)
                If Not lookupTool Is Nothing Then
                    dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Country, "")
                    If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                        dvLookup = New DataView(dsLookUp.Tables(0))
                        dvLookup.RowFilter = "Country_ID = " & Spotlight.Data.SQLFunctions.PrepareGUIDForSP(CountryID)
                        If dvLookup.Count > 0 Then
                            TelephoneCountryCode = CType(dvLookup.Item(0).Item("TelephoneCode"), String)
                            If TelephoneCountryCode.Trim().Length > 0 Then XMLifeWriter.WriteElementString(XMLNodeName, TelephoneCountryCode)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
            Return TelephoneCountryCode
        End Function

        ''' <summary>
        ''' Writes the country with its dialling code in the tc attribute and the F0 country name as
        ''' text. An unknown country or a blank dialling code writes nothing.
        ''' </summary>
        Public Shared Sub WriteXMLifE_AddressCountryCode(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal CountryID As String)
            Dim TelephoneCountryCode As String = ""
            Dim lookupTool As Spotlight.ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView
            Try
                lookupTool = New Spotlight.ClientServices.Utilities.LookUp(Token, LogTrace)
                If Not lookupTool Is Nothing Then
                    dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Country, "")
                    If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                        dvLookup = New DataView(dsLookUp.Tables(0))
                        dvLookup.RowFilter = "Country_ID = " & Spotlight.Data.SQLFunctions.PrepareGUIDForSP(CountryID)
                        If dvLookup.Count > 0 Then
                            TelephoneCountryCode = CType(dvLookup.Item(0).Item("TelephoneCode"), String)
                            Dim sCountryName As String = CType(dvLookup.Item(0).Item("F0"), String)
                            If TelephoneCountryCode.Trim().Length > 0 Then
                                XMLifeWriter.WriteStartElement(XMLNodeName)
                                XMLifeWriter.WriteAttributeString("tc", TelephoneCountryCode)
                                XMLifeWriter.WriteString(sCountryName)
                                XMLifeWriter.WriteEndElement()
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Writes the F0 title text for PrefixID, the reverse of SetTitleIDFromDescription. An
        ''' unknown ID or a blank title writes nothing.
        ''' </summary>
        Public Shared Sub WriteXMLifE_PersonPrefix(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal PrefixID As Long)

            Dim lookupTool As ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView

            Try
                lookupTool = New Spotlight.ClientServices.Utilities.LookUp(Token, LogTrace)
                If Not lookupTool Is Nothing Then
                    dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Title, "")
                    If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                        dvLookup = New DataView(dsLookUp.Tables(0))
                        dvLookup.RowFilter = "Title_ID = " & Spotlight.Data.SQLFunctions.PrepareNumForSP(PrefixID, True)
                        If dvLookup.Count > 0 Then
                            Dim PersonPrefix As String = CType(dvLookup.Item(0).Item("F0"), String)
                            If PersonPrefix.Trim().Length > 0 Then XMLifeWriter.WriteElementString(XMLNodeName, PersonPrefix)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Works in two steps. First it finds the local bank account type whose F0 equals
        ''' BankAccountType and takes its Rem_BankAccountType_ID. Then it joins LUM_LookupMapping
        ''' with TL_BankAccountTypes to fetch the mapping of any local type sharing that Rem ID, and
        ''' that mapping supplies the tc code and text. Nothing is written if either step finds no
        ''' row.
        ''' </summary>
        Public Shared Sub WriteXMLifE_BankAccountType(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal BankAccountType As String)
            Dim remID As String = ""
            Dim lookupTool As Spotlight.ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView
            Dim dataHelper As Spotlight.Data.DataHelper

            Try
                lookupTool = New Spotlight.ClientServices.Utilities.LookUp(Token, LogTrace)
                If Not lookupTool Is Nothing Then
                    dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.BankAccountTypes, "")
                    If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                        dvLookup = New DataView(dsLookUp.Tables(0))
                        ' Uses an exact = comparison here, unlike the LIKE matches used when
                        ' reading titles and banks.
                        dvLookup.RowFilter = "F0 = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(BankAccountType)
                        If dvLookup.Count > 0 Then

                            remID = CType(dvLookup.Item(0).Item("Rem_BankAccountType_ID"), String)

                            ' A blank Rem ID stops before the second query, so no element is
                            ' written.
                            If remID.Trim().Length > 0 Then
                                dataHelper = New Spotlight.Data.DataHelper(Token, LogTrace)
                                Dim strSQL As String = "SELECT " & _
                                                        "	LU.ThirdParty , LU.ThirdPartyLookupTable, LU.ThirdPartyLookupID, LU.ThirdPartyLookupDescription, LU.LocalLookupTableGUID " & _
                                                        " FROM " & _
                                                        "	LUM_LookupMapping LU, TL_BankAccountTypes SL" & _
                                                        " WHERE " & _
                                                        "	LU.LocalLookupTable = 'TL_BankAccountTypes'" & _
                                                        " AND LU.LocalLookupTableGUID = SL.BankAccountType_ID" & _
                                                        " AND SL.Rem_BankAccountType_ID = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(remID)
                                If dataHelper.GetDataSet(CommandType.Text, strSQL, Nothing) Then
                                    ' dsLookUp is reused for the join result; the first lookup is
                                    ' no longer needed once remID is read.
                                    dsLookUp = dataHelper.DataSet
                                    If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                                        Dim ThirdPartyLookupID As String = Spotlight.Data.SQLFunctions.GetFieldValue(dsLookUp, "ThirdPartyLookupID").ToString()
                                        Dim ThirdPartyLookupDescription As String = Spotlight.Data.SQLFunctions.GetFieldValue(dsLookUp, "ThirdPartyLookupDescription").ToString()
                                        'Build Xml Node for xml
                                        XMLifeWriter.WriteStartElement(XMLNodeName)
                                        XMLifeWriter.WriteAttributeString("tc", ThirdPartyLookupID)
                                        XMLifeWriter.WriteString(CType(IIf(ThirdPartyLookupDescription.Trim().Length = 0, "", ThirdPartyLookupDescription), String))
                                        XMLifeWriter.WriteEndElement()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                lookupTool = Nothing
                dsLookUp = Nothing
                dataHelper = Nothing
                dvLookup = Nothing
            End Try
        End Sub

        Public Shared Sub WriteXMLifE_BankName(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal TLBankID As Long)

            Dim lookupTool As ClientServices.Utilities.LookUp
            Dim dsLookUp As DataSet
            Dim dvLookup As DataView

            Try
                lookupTool = New Spotlight.ClientServices.Utilities.LookUp(Token, LogTrace)
                If Not lookupTool Is Nothing Then
                    dsLookUp = lookupTool.GetLookup(ClientServices.Enums.LookUpType.Bank, "")
                    If Spotlight.Data.SQLFunctions.HasData(dsLookUp, 0) Then
                        dvLookup = New DataView(dsLookUp.Tables(0))
                        dvLookup.RowFilter = "Bank_ID = " & Spotlight.Data.SQLFunctions.PrepareNumForSP(TLBankID, True)
                        If dvLookup.Count > 0 Then
                            Dim TLBankName As String = CType(dvLookup.Item(0).Item("F0"), String)
                            If TLBankName.Trim().Length > 0 Then XMLifeWriter.WriteElementString(XMLNodeName, TLBankName)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                lookupTool = Nothing
                dsLookUp = Nothing
                dvLookup = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Runs in the reverse direction from the other tc writers. It maps the description to its
        ''' OLife ID, with ThirdParty 'Olife' and table 'NicheMarket', then writes that ID as tc and
        ''' the given description as text. Blank input or an unmapped description writes nothing.
        ''' </summary>
        Public Shared Sub WriteXMLifE_NicheMarket(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal NicheMarket As String)

            Dim dataHelper As Spotlight.Data.DataHelper
            Dim strSql As String
            Dim ds As DataSet

            Try
                If NicheMarket.Trim().Length > 0 Then
                    dataHelper = New Spotlight.Data.DataHelper(Token, LogTrace)
                    strSql = "select	ThirdPartyLookupID from LUM_LookupMapping " & _
                        "where	ThirdParty = 'Olife' and ThirdPartyLookupTable = 'NicheMarket' and ThirdPartyLookupDescription = " & Spotlight.Data.SQLFunctions.PrepareStringForSP(NicheMarket)
                    If dataHelper.GetDataSet(CommandType.Text, strSql, Nothing) Then
                        ds = dataHelper.DataSet
                        If Spotlight.Data.SQLFunctions.HasData(ds, 0) Then
                            Dim ThirdPartyLookupID As String = Spotlight.Data.SQLFunctions.GetFieldValue(ds, "ThirdPartyLookupID").ToString()
                            'Build Xml Node for xml
                            XMLifeWriter.WriteStartElement(XMLNodeName)
                            XMLifeWriter.WriteAttributeString("tc", ThirdPartyLookupID)
                            XMLifeWriter.WriteString(CType(IIf(NicheMarket.Trim().Length = 0, "", NicheMarket), String))
                            XMLifeWriter.WriteEndElement()
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                ds = Nothing
                dataHelper = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Maps an OLife market segment ID to its description and writes the ID itself as tc. The
        ''' value -1 writes nothing. The 0 that SetMarketSegmentFromTC stores for a missing element
        ''' is still looked up, and is written if a mapping for it exists.
        ''' </summary>
        Public Shared Sub WriteXMLifE_MarketSegment(ByRef XMLifeWriter As System.Xml.XmlTextWriter, ByVal Token As String, ByVal LogTrace As Boolean, ByVal XMLNodeName As String, ByVal MarketSegment As Integer)

            Dim dataHelper As Spotlight.Data.DataHelper
            Dim strSql As String
            Dim ds As DataSet

            Try
                If MarketSegment <> -1 Then
                    dataHelper = New Spotlight.Data.DataHelper(Token, LogTrace)
                    strSql = "select	ThirdPartyLookupDescription" & _
                                    " from     LUM_LookupMapping" & _
                                    " where	ThirdParty = 'Olife' and ThirdPartyLookupTable = 'MarketSegment'" & _
                                    " and ThirdPartyLookupID = " & Spotlight.Data.SQLFunctions.PrepareNumForSP(CType(MarketSegment, String), True)
                    If dataHelper.GetDataSet(CommandType.Text, strSql, Nothing) Then
                        ds = dataHelper.DataSet
                        If Spotlight.Data.SQLFunctions.HasData(ds, 0) Then
                            Dim ThirdPartyLookupDescription As String = Spotlight.Data.SQLFunctions.GetFieldValue(ds, "ThirdPartyLookupDescription").ToString()
                            'Build Xml Node for xml
                            XMLifeWriter.WriteStartElement(XMLNodeName)
                            XMLifeWriter.WriteAttributeString("tc", CType(MarketSegment, String))
                            XMLifeWriter.WriteString(CType(IIf(ThirdPartyLookupDescription.Trim().Length = 0, "", ThirdPartyLookupDescription), String))
                            XMLifeWriter.WriteEndElement()
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                'Free object
                ds = Nothing
                dataHelper = Nothing
            End Try
        End Sub
#End Region

#Region "Methods to help with Transaction management ie Rollback"
        ''' <summary>
        ''' Does nothing when DataTransaction is Nothing, so it can be called from an error path
        ''' even if no transaction was created.
        ''' </summary>
        Public Shared Sub RollbackTransaction(ByRef DataTransaction As Spotlight.Data.DataTransaction)
            If Not DataTransaction Is Nothing Then
                DataTransaction.Rollback()
            End If
        End Sub

        ''' <summary>
        ''' Sets the caller's variable to Nothing through ByRef. A Collection is cleared from the
        ''' variable only when it holds items; a reference to an empty Collection is left in place.
        ''' </summary>
        Public Shared Sub FreeObject(ByRef ObjectToFree As Object)

            If Not ObjectToFree Is Nothing Then
                If TypeOf ObjectToFree Is Collection Then
                    If CType(ObjectToFree, Collection).Count > 0 Then
                        ObjectToFree = Nothing
                    End If
                Else
                    ObjectToFree = Nothing
                End If
            End If
        End Sub
#End Region

    End Class
End Namespace
