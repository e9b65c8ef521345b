' Maps one individual client between the Individual object held in CSParty and the person part of
' an XMLifE party. The three write overrides emit party, risk and extension elements through the
' shared XMLifEWriter and then call the base version. The person-specific output therefore comes
' before whatever the base adds in each section. SetProperties reads elements back from
' FirstParty, changing only fields whose elements are present, then fills the part-time activities
' through SetRiskProperties and finishes with the base SetProperties. One constructor prepares an
' empty Individual on a data transaction for reading XML in; the other loads an existing client by
' CLID for writing it out.
Option Strict On
Option Explicit On 

Imports System.Xml

Namespace XMLife
    Friend Class Person
        Inherits Party


        ''' <summary>
        ''' Writes the party-level elements and the nested Person element from the Individual, then
        ''' hands over to the base writer. Each element becomes a child of whatever element is
        ''' currently open on the writer, which the path comments take to be Party.
        ''' </summary>
        Protected Overrides Sub WriteXMLifE()

            'Implementation for XMLifE (Octet III) Conversion

            Try

                ' Option Strict needs the explicit cast. Both constructors put an Individual into
                ' CSParty; any other object would make the cast throw, and the Catch below would
                ' wrap that failure.
                With CType(MyBase.CSParty, ClientServices.Client.Individual)

                    'OLifE/Party/PartyTypeCode
                    XMLifEWriter.WriteStartElement("PartyTypeCode")
                    ' The type code is fixed at 1 with the text Person, since this class only ever
                    ' describes individuals.
                    XMLifEWriter.WriteAttributeString("tc", "1")
                    XMLifEWriter.WriteString("Person")
                    XMLifEWriter.WriteEndElement()

                    'OLifE/Party/FullName
                    XMLifEWriter.WriteElementString("FullName", .DisplayName)

                    'OLifE/Party/IDReferenceNo
                    XMLifEWriter.WriteElementString("IDReferenceNo", .IDDocumentNumber)

                    'OLifE/Party/IDReferenceType
                    If Not (.IDDocumentNumber Is Nothing) Then
                        ' A blank ID number still yields an empty IDReferenceNo above, but no
                        ' IDReferenceType; for example "  " trims to length 0 and is skipped.
                        If (.IDDocumentNumber.Trim.Length > 0) Then
                            XMLifEWriter.WriteStartElement("IDReferenceType")
                            ' XmlConvert turns 4 into the text "4". It is paired with a fixed
                            ' description and is the only ID reference type this method writes.
                            XMLifEWriter.WriteAttributeString("tc", System.Xml.XmlConvert.ToString(4))
                            XMLifEWriter.WriteString("National id doc (SA)")
                            XMLifEWriter.WriteEndElement()

                        End If
                    End If

                    'OLifE/Party/TaxOffice
                    XMLifEWriter.WriteElementString("TaxOffice", .TaxOffice)

                    'OLifE/Party/Person
                    XMLifEWriter.WriteStartElement("Person")

                    'OLifE/Party/Person/FirstName
                    XMLifEWriter.WriteElementString("FirstName", .First1)

                    'OLifE/Party/Person/LastName
                    XMLifEWriter.WriteElementString("LastName", .Surname)

                    'OLifE/Party/Person/NickName
                    XMLifEWriter.WriteElementString("NickName", .KnownAs)

                    'OLifE/Party/Person/Initials
                    XMLifEWriter.WriteElementString("Initials", .Initials)

                    'OLifE/Party/Person/Prefix 'tc
                    XMLLifeFunctions.WriteXMLifE_PersonPrefix(XMLifEWriter, Token, LogTrace, "Prefix", .TitleID)

                    'OLifE/Party/Person/Occupation
                    XMLifEWriter.WriteElementString("Occupation", .Occupation)

                    'OLifE/Party/Person/MarStat 'tc
                    XMLLifeFunctions.WriteXMLifE_TC(XMLifEWriter, Token, LogTrace, "MarStat", "TL_Marital", .MaritalType.ToString)

                    'OLifE/Party/Person/Gender 'tc
                    XMLLifeFunctions.WriteXMLifE_TC(XMLifEWriter, Token, LogTrace, "Gender", "TL_SexType", .GenderID.ToString)

                    'OLifE/Party/Person/BirthDate
                    XMLLifeFunctions.WriteXMLifE_Date(XMLifEWriter, "BirthDate", .DateOfBirth)

                    'OLifE/Party/Person/PassportNo
                    XMLifEWriter.WriteElementString("PassportNo", "")

                    'OLifE/Party/Person/Citizenship 'tc
                    XMLLifeFunctions.WriteXMLifE_TC(XMLifEWriter, Token, LogTrace, "Citizenship", "TL_Nationality", .NationalityID.ToString)

                    'OLifE/Party/Person/OccupClass
                    XMLifEWriter.WriteElementString("OccupClass", "")

                    'OLifE/Party/Person/EstRetireDate
                    If (.DateOfBirth <> Nothing) And (.DateOfBirth <> #12:00:00 PM#) Then
                        ' The estimated retirement date is the birth date plus RetirementAge whole
                        ' years, so 15 March 1980 with age 65 gives 15 March 2045, and 29 February
                        ' 1980 gives 28 February 2045. The guard skips the element when the birth
                        ' date is the DateTime default or the time-only literal, both of which
                        ' fall on 1 January of year 1.
                        XMLLifeFunctions.WriteXMLifE_Date(XMLifEWriter, "EstRetireDate", .DateOfBirth.AddYears(Convert.ToInt32(.RetirementAge)))
                    End If

                    'OLifE/Party/Person/EstSalary
                    XMLifEWriter.WriteElementString("EstSalary", "")

                    'OLifE/Party/Person/HighestEducationalLevel 'tc
                    XMLLifeFunctions.WriteXMLifE_TC(XMLifEWriter, Token, LogTrace, "HighestEducationalLevel", "TL_Education", .EducationID.ToString)

                    'OLifE/Party/Person/EthnicType 'tc
                    XMLLifeFunctions.WriteXMLifE_TC(XMLifEWriter, Token, LogTrace, "EthnicType", "TL_Race", .RaceID.ToString)

                    'OLifE/Party/Person/SmokerStat 'tc
                    XMLLifeFunctions.WriteXMLifE_TC(XMLifEWriter, Token, LogTrace, "SmokerStat", "TL_SmokerType", .SmokerTypeID.ToString)

                    'OLifE/Party/Person/OLifEExtension
                    XMLifEWriter.WriteStartElement("OLifEExtension")
                    ' The two extra first names are joined by one space, and SetProperties reads
                    ' the whole text back into First2 alone. After a round trip, First2 holds both
                    ' names and First3 keeps its old value. If both are empty, the element holds a
                    ' single space.
                    XMLifEWriter.WriteElementString("OtherNames", .First2 & " " & .First3)
                    XMLifEWriter.WriteEndElement()

                    'End of OLifE/Party/Person
                    XMLifEWriter.WriteEndElement()

                End With

                ' Runs after the Person element is closed, so the base output lands after it
                ' inside the same parent.
                MyBase.WriteXMLifE()

            Catch ex As Exception

                ' Any failure is rethrown as a plain Exception whose message is the full text of
                ' the original, stack trace included. Callers therefore cannot catch the original
                ' exception type from this method.
                Throw New Exception(ex.ToString)

            End Try

            'End of Implementation for XMLifE (Octet III) Conversion

        End Sub

        ''' <summary>
        ''' Writes a Risk element with exactly four PartTimeActivity entries, one per avocation,
        ''' even when an avocation is empty. SetRiskProperties maps entries by position, so the
        ''' fixed count and order line up with Avocation1 to Avocation4.
        ''' </summary>
        Protected Overrides Sub WriteXMLifeRisk()

            'Implementation for XMLifE (Octet III) Conversion

            Try

                With CType(MyBase.CSParty, ClientServices.Client.Individual)

                    'OLifE/Risk
                    XMLifEWriter.WriteStartElement("Risk")

                    'OLifE/Risk/OLifEExtension
                    XMLifEWriter.WriteStartElement("OLifEExtension")

                    'OLifE/Risk/OLifEExtension/
                    XMLifEWriter.WriteStartElement("PartTimeActivityInfo")  'You will always have 4 of these
                    XMLifEWriter.WriteStartElement("PartTimeActivity")
                    ' Each id gets a fresh GUID, so ids change on every export. Reading back
                    ' ignores them and relies on order instead.
                    XMLifEWriter.WriteAttributeString("id", "PartTimeActivity_" & Guid.NewGuid.ToString)
                    XMLifEWriter.WriteElementString("ActivityDescription", .Avocation1)
                    XMLifEWriter.WriteEndElement()  'PartTimeActivity 1

                    XMLifEWriter.WriteStartElement("PartTimeActivity")
                    XMLifEWriter.WriteAttributeString("id", "PartTimeActivity_" & Guid.NewGuid.ToString)
                    XMLifEWriter.WriteElementString("ActivityDescription", .Avocation2)
                    XMLifEWriter.WriteEndElement()  'PartTimeActivity 2

                    XMLifEWriter.WriteStartElement("PartTimeActivity")
                    XMLifEWriter.WriteAttributeString("id", "PartTimeActivity_" & Guid.NewGuid.ToString)
                    XMLifEWriter.WriteElementString("ActivityDescription", .Avocation3)
                    XMLifEWriter.WriteEndElement()  'PartTimeActivity 3

                    XMLifEWriter.WriteStartElement("PartTimeActivity")
                    XMLifEWriter.WriteAttributeString("id", "PartTimeActivity_" & Guid.NewGuid.ToString)
                    XMLifEWriter.WriteElementString("ActivityDescription", .Avocation4)
                    XMLifEWriter.WriteEndElement()  'PartTimeActivity 4
                    XMLifEWriter.WriteEndElement()  'PartTimeActivityInfo

                    XMLifEWriter.WriteEndElement()  'OLifEExtension

                    XMLifEWriter.WriteEndElement()  'Risk

                End With

                ' Called after Risk is closed, so the base output follows the whole Risk element.
                MyBase.WriteXMLifeRisk()

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            End Try

            'End of Implementation for XMLifE (Octet III) Conversion

        End Sub

        ''' <summary>
        ''' Writes worksite and stop-order extension data: WorkGroupNo as the worksite code, niche
        ''' and market segment through lookup helpers, and Suburb and WorkSiteName as employer
        ''' division and name. SetProperties reads the same elements back into the same fields.
        ''' </summary>
        Protected Overrides Sub WriteXMLifeOLifEExtensions()

            'Implementation for XMLifE (Octet III) Conversion

            Try

                With CType(MyBase.CSParty, ClientServices.Client.Individual)

                    'OLifE/OLifEExtensions
                    XMLifEWriter.WriteStartElement("OLifEExtension")

                    'OLifE/OLifEExtensions/WorksiteInfo
                    XMLifEWriter.WriteStartElement("WorkSiteInfo")
                    ' The GUID-based id is new on each export and is not used when reading back.
                    XMLifEWriter.WriteAttributeString("id", "WorkSiteInfo_" & Guid.NewGuid.ToString)

                    'OLifE/OLifEExtensions/WorksiteInfo/WorkSiteCode
                    XMLifEWriter.WriteElementString("WorkSiteCode", .WorkGroupNo)

                    'OLifE/OLifEExtensions/WorksiteInfo/NicheMarket 'As tc
                    XMLLifeFunctions.WriteXMLifE_NicheMarket(XMLifEWriter, Token, LogTrace, "NicheMarket", .NicheDescription)

                    'OLifE/OLifEExtensions/WorksiteInfo/MarketSegment 'As tc
                    XMLLifeFunctions.WriteXMLifE_MarketSegment(XMLifEWriter, Token, LogTrace, "MarketSegment", .MarketSegment)

                    'End OLifE/OLifEExtensions/WorksiteInfo
                    XMLifEWriter.WriteEndElement()

                    'OLifE/OLifEExtensions/StopOrderInfo
                    XMLifEWriter.WriteStartElement("StopOrderInfo")
                    XMLifEWriter.WriteAttributeString("id", "StopOrderInfo_" & Guid.NewGuid.ToString)

                    'OLifE/OLifEExtensions/StopOrderInfo/EmployerDivision
                    XMLifEWriter.WriteElementString("EmployerDivision", .Suburb)

                    'OLifE/OLifEExtensions/StopOrderInfo/EmployerName
                    XMLifEWriter.WriteElementString("EmployerName", .WorkSiteName)

                    'End of OLifE/OLifEExtensions/StopOrderInfo
                    XMLifEWriter.WriteEndElement()

                    'End of OLifE/OLifEExtensions
                    XMLifEWriter.WriteEndElement()

                End With

                MyBase.WriteXMLifeOLifEExtensions()

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            End Try

            'End of Implementation for XMLifE (Octet III) Conversion

        End Sub


        Protected Overrides Function SetRiskProperties() As Boolean

            Dim blnReturn As Boolean = False

            'Implementation for XMLifE (Octet III) Conversion

            Try

                With CType(MyBase.CSParty, ClientServices.Client.Individual)


                    ' The query is relative to FirstParty, and the double slash matches
                    ' PartTimeActivity at any depth below PartTimeActivityInfo. Matches come back
                    ' in document order.
                    Dim SearchString As String = "Risk/OLifEExtension/PartTimeActivityInfo//PartTimeActivity/ActivityDescription"
                    Dim RiskNodes As XmlNodeList = Me.FirstParty.SelectNodes(SearchString)
                    ' Matches are assigned by position. With two matches only Avocation1 and
                    ' Avocation2 change, while Avocation3 and Avocation4 keep their previous
                    ' values; a fifth or later match is ignored.
                    If RiskNodes.Count > 0 Then
                        .Avocation1 = RiskNodes.Item(0).InnerText
                    End If
                    If RiskNodes.Count > 1 Then
                        .Avocation2 = RiskNodes.Item(1).InnerText
                    End If
                    If RiskNodes.Count > 2 Then
                        .Avocation3 = RiskNodes.Item(2).InnerText
                    End If
                    If RiskNodes.Count > 3 Then
                        .Avocation4 = RiskNodes.Item(3).InnerText
                    End If


                End With

                ' Reached only when nothing threw, so this function returns True or throws, never
                ' False.
                blnReturn = True

            Catch exSL As SpotlightXMLifeWrongCodeException

                With exSL

                    ' Attaches the party's FullName to the exception so the error names the person
                    ' concerned. The same exception object is then rethrown rather than wrapped.
                    XMLLifeFunctions.SetValue(.PartyName, Me.FirstParty, "FullName")

                End With

                Throw exSL

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            End Try

            'End of Implementation for XMLifE (Octet III) Conversion

            Return blnReturn

        End Function

        ''' <summary>
        ''' Copies the XMLifE party into the Individual. Each field is set only when its element
        ''' exists, and for coded values only when its tc attribute exists, so on update an omitted
        ''' element leaves the stored value alone. Birth date and retirement age follow the
        ''' mode-specific rules further down.
        ''' </summary>
        Protected Overrides Function SetProperties() As Boolean

            Dim blnReturn As Boolean = False

            'Implementation for XMLifE (Octet III) Conversion

            Try

                With CType(MyBase.CSParty, ClientServices.Client.Individual)

                    'OLifE/Party/IDReferenceNo
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "IDReferenceNo") Then
                        XMLLifeFunctions.SetValue(.IDDocumentNumber, Me.FirstParty, "IDReferenceNo")
                    End If
                    'OLifE/Party/TaxOffice
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "TaxOffice") Then
                        XMLLifeFunctions.SetValue(.TaxOffice, Me.FirstParty, "TaxOffice")
                    End If

                    'OLifE/Party/Person/Prefix 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/Prefix") Then
                        ' The title is resolved from the prefix text through the data transaction
                        ' rather than from a tc attribute. Presence is checked on the element
                        ' only.
                        XMLLifeFunctions.SetTitleIDFromDescription(.TitleID, Me.DataTransaction, Me.FirstParty, "Person/Prefix")
                    End If

                    'OLifE/Party/Person/FirstName
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/FirstName") Then
                        XMLLifeFunctions.SetValue(.First1, Me.FirstParty, "Person/FirstName")
                    End If

                    'OLifE/Party/Person/LastName
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/LastName") Then
                        XMLLifeFunctions.SetValue(.Surname, Me.FirstParty, "Person/LastName")

                    End If

                    'OLifE/Party/Person/NickName
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/NickName") Then
                        XMLLifeFunctions.SetValue(.KnownAs, Me.FirstParty, "Person/NickName")
                    End If

                    'OLifE/Party/Person/EstRetireDate
                    Dim dteRetirementDate As DateTime
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/EstRetireDate") Then
                        ' Both dates go into locals first because retirement age is derived from
                        ' the pair. When an element is missing, its local stays at the DateTime
                        ' default.
                        XMLLifeFunctions.SetValue(dteRetirementDate, Me.FirstParty, "Person/EstRetireDate")
                    End If

                    'OLifE/Party/Person/BirthDate
                    Dim dteDateOfBirth As DateTime
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/BirthDate") Then
                        XMLLifeFunctions.SetValue(dteDateOfBirth, Me.FirstParty, "Person/BirthDate")
                    End If


                    'OLifE/Party/Person/Citizenship 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/Citizenship", "tc") Then
                        ' Coded values hand the data transaction, the tc attribute name and a list
                        ' name to the helper. An element without a tc attribute is skipped
                        ' entirely.
                        XMLLifeFunctions.SetValue(.NationalityID, Me.DataTransaction, Me.FirstParty, _
                                                  "Person/Citizenship", "tc", "Nation")
                    End If

                    'Here we calculate the retiement age
                    Dim intRetireAge As Integer = SLDate.GetYearsDifference(dteDateOfBirth, dteRetirementDate, False)
                    ' On insert, any result that is not above zero becomes 65. On update the
                    ' computed value is stored as it is when both dates are given.
                    If (ClassMode = Enums.ClassMode.Insert) Then
                        ' The <> 65 test does not change the outcome, because a computed 65 falls
                        ' to the Else branch and still stores 65. For example, 60 stores 60, while
                        ' 0 or -3 stores 65.
                        If (intRetireAge <> 65) And (intRetireAge > 0) Then
                            .RetirementAge = intRetireAge
                        Else
                            .RetirementAge = 65
                        End If

                    Else
                        ' Sending only one of the two dates keeps the stored age. Sending both
                        ' with a computed 0 stores 0, unlike the insert path.
                        If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/EstRetireDate") AndAlso XMLLifeFunctions.HasElement(Me.FirstParty, "Person/BirthDate") Then
                            .RetirementAge = intRetireAge
                        End If

                    End If

                    'OLifE/Party/Person/Initials
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/Initials") Then
                        XMLLifeFunctions.SetValue(.Initials, Me.FirstParty, "Person/Initials")
                    End If

                    'OLifE/Party/Person/Occupation
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/Occupation") Then
                        XMLLifeFunctions.SetValue(.Occupation, Me.FirstParty, "Person/Occupation")
                    End If

                    'OLifE/Party/Person/MarStat 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/MarStat", "tc") Then
                        XMLLifeFunctions.SetValue(.MaritalType, Me.DataTransaction, Me.FirstParty, _
                                                  "Person/MarStat", "tc", "Marital Status")
                    End If

                    'OLifE/Party/Person/Gender 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/Gender", "tc") Then
                        XMLLifeFunctions.SetValue(.GenderID, Me.DataTransaction, Me.FirstParty, _
                                                  "Person/Gender", "tc", "Gender Type")
                    End If

                    'OLifE/Party/Person/BirthDate
                    If (ClassMode = Enums.ClassMode.Insert) OrElse XMLLifeFunctions.HasElement(Me.FirstParty, "Person/BirthDate") Then
                        ' On insert the birth date is always assigned, so a missing BirthDate
                        ' stores the DateTime default; on update it changes only when the element
                        ' is present. The age calculation above used the local value, so this
                        ' step's position does not affect it.
                        .DateOfBirth = dteDateOfBirth
                    End If

                    'OLifE/Party/Person/HighestEducationalLevel 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/HighestEducationalLevel", "tc") Then
                        XMLLifeFunctions.SetValue(.EducationID, Me.DataTransaction, Me.FirstParty, _
                                                  "Person/HighestEducationalLevel", "tc", "Educational Level")
                    End If

                    'OLifE/Party/Person/EthnicType 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/EthnicType", "tc") Then
                        XMLLifeFunctions.SetValue(.RaceID, Me.DataTransaction, Me.FirstParty, _
                                                  "Person/EthnicType", "tc", "Ethnic Type")
                    End If

                    'OLifE/Party/Person/SmokerStat 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/SmokerStat", "tc") Then
                        XMLLifeFunctions.SetValue(.SmokerTypeID, Me.DataTransaction, Me.FirstParty, _
                                                  "Person/SmokerStat", "tc", "Smoker Status")
                    End If

                    'OLifE/OLifEExtension/WorksiteInfo/WorkSiteCode
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "OLifEExtension/WorkSiteInfo/WorkSiteCode") Then
                        XMLLifeFunctions.SetValue(.WorkGroupNo, Me.FirstParty, "OLifEExtension/WorkSiteInfo/WorkSiteCode")
                    End If

                    'OLifE/OLifEExtension/WorksiteInfo/NicheMarket
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "OLifEExtension/WorkSiteInfo/NicheMarket") Then
                        XMLLifeFunctions.SetValue(.NicheDescription, Me.FirstParty, "OLifEExtension/WorkSiteInfo/NicheMarket")
                    End If

                    'OLifE/OLifEExtension/WorksiteInfo/MarketSegment 'tc
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "OLifEExtension/WorkSiteInfo/MarketSegment") Then
                        ' Presence is checked on the element, not on its tc attribute, unlike the
                        ' other coded values.
                        XMLLifeFunctions.SetMarketSegmentFromTC(.MarketSegment, Me.FirstParty, "OLifEExtension/WorkSiteInfo/MarketSegment", "tc")
                    End If

                    'OLifE/OLifEExtension/StopOrderInfo/EmployerDivision
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "OLifEExtension/StopOrderInfo/EmployerDivision") Then
                        XMLLifeFunctions.SetValue(.Suburb, Me.FirstParty, "OLifEExtension/StopOrderInfo/EmployerDivision")
                    End If

                    'OLifE/OLifEExtension/StopOrderInfo/EmployerName
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "OLifEExtension/StopOrderInfo/EmployerName") Then
                        XMLLifeFunctions.SetValue(.WorkSiteName, Me.FirstParty, "OLifEExtension/StopOrderInfo/EmployerName")
                    End If

                    'OLifE/Party/PriorName/LastName
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "PriorName/LastName") Then
                        ' Read-only mapping: none of this class's write methods emits a PriorName
                        ' element.
                        XMLLifeFunctions.SetValue(.MaidenName, Me.FirstParty, "PriorName/LastName")
                    End If

                    'OLifE/Party/OLifEExtension/OtherNames
                    If XMLLifeFunctions.HasElement(Me.FirstParty, "Person/OLifEExtension/OtherNames") Then
                        ' The whole OtherNames text goes into First2; First3 is never set from
                        ' XML.
                        XMLLifeFunctions.SetValue(.First2, Me.FirstParty, "Person/OLifEExtension/OtherNames")
                    End If

                    ' SetRiskProperties shares the same FirstParty and CSParty, so the avocations
                    ' are filled before the base class runs.
                    blnReturn = SetRiskProperties()

                End With

                ' Overwrites the value from SetRiskProperties, which can only be True at this
                ' point, so the function's result is the base SetProperties result.
                blnReturn = MyBase.SetProperties()

            Catch exSL As SpotlightXMLifeWrongCodeException

                With exSL

                    XMLLifeFunctions.SetValue(.PartyName, Me.FirstParty, "FullName")

                End With

                Throw exSL

            Catch ex As Exception

                Throw New Exception(ex.ToString)

            End Try

            'End of Implementation for XMLifE (Octet III) Conversion

            Return blnReturn

        End Function


        ''' <summary>
        ''' Used for reading XML in. The base receives the document and the party node list, and an
        ''' empty Individual bound to the same data transaction is then placed in CSParty, which
        ''' every override here casts and uses.
        ''' </summary>
        Public Sub New(ByVal DataTransaction As Data.DataTransaction, _
                       ByVal XMLifEDocument As XmlDocument, _
                       ByVal OLifePartyNodeList As XmlNodeList, _
                       Optional ByVal AllowDuplicates As Boolean = False)

            MyBase.New(DataTransaction, Enums.PartyType.Person, OLifePartyNodeList, XMLifEDocument, AllowDuplicates)

            CSParty = New ClientServices.Client.Individual(Me.DataTransaction)

        End Sub

        ''' <summary>
        ''' Used for writing out an existing client, identified by token and CLID rather than by a
        ''' data transaction.
        ''' </summary>
        Public Sub New(ByVal Token As String, _
                       ByVal CLID As String, _
                       ByVal LogTrace As Boolean)

            MyBase.New(Token, Enums.PartyType.Person, CLID, LogTrace)

            CSParty = New ClientServices.Client.Individual(Me.Token, Me.LogTrace)

            ' The client is loaded under the login's parent CLID. A False result throws, so a
            ' Person built this way always holds a loaded Individual.
            If Not (CType(Me.CSParty, ClientServices.Client.Individual).Refresh(CType(Me.CSParty, ClientServices.Client.Individual).GetLoginParentCLID, CLID)) Then
                Throw New Exception("Client does not exist on database or you try to access a client that is not in your login group.")
            End If

        End Sub

    End Class
End Namespace
