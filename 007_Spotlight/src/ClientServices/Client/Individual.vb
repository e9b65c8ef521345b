' Loads, searches, creates and saves individual client records through the SQLFunctions data
' helpers. The Individual class keeps one person's contact, employment, marital and
' part-time-activity details as properties. Refresh runs GetIndividual's query and passes the
' result to SetPropertyValues, and Update later writes the changes back. Property setters raise
' four dirty flags: the inherited IsDirty for the main record and three private flags for the
' employment, marital and activity groups, each saved by its own stored procedure. Update saves
' the main record first because, on insert, that call fills in the CLID that the group saves and
' UpdateCollections then use.
Imports Spotlight.Data.SQLFunctions
Imports Spotlight.Utility.Utilities.Utilities
Imports System.Web
Namespace ClientServices.Client
#Region " Individual "

    ''' <summary>
    ''' Marked Serializable, so every private field below, the three group dirty flags included, is
    ''' part of the object's serialized state alongside whatever the Client base contributes.
    ''' </summary>
    <Serializable()> Public Class Individual
        Inherits Client

        ''' <summary>
        ''' Filled only by SetPropertyValues from the loaded LastUpdateDate column and exposed
        ''' through a read-only property. Update passes it back unchanged to the insert and update
        ''' procedures, so it carries the value last read from the database, or DateTime.MinValue on
        ''' a new record.
        ''' </summary>
        Private m_dtmLastUpdateDate As DateTime
        ''' <summary>
        ''' The string fields are written only through setters that turn Nothing into an empty
        ''' string and trim the value. After any assignment they therefore hold trimmed text, but
        ''' until first assigned they start out as Nothing.
        ''' </summary>
        Private m_strSurname As String
        Private m_strInitials As String
        Private m_strFirst1 As String
        Private m_strKnownAs As String
        ''' <summary>
        ''' Lookup identifiers are held as Long, but Update narrows them with CInt before sending
        ''' them as Int parameters. A value outside the Integer range raises an OverflowException
        ''' there before any database call is made.
        ''' </summary>
        Private m_lngTitleID As Long
        Private m_lngGenderID As Long
        Private m_lngPrefferedMailID As Long

        ''' <summary>
        ''' A DateTime field that has not been loaded or assigned holds DateTime.MinValue, which is
        ''' the value VB's Nothing gives a DateTime, and that value is what reaches the stored
        ''' procedures in that case.
        ''' </summary>
        Private m_dtmDateOfBirth As DateTime
        ''' <summary>
        ''' Kept as Long, but Update narrows it with CShort to match the Int16 parameter of
        ''' CreateIndividual and UpdateIndividual, which send it as a one-byte TinyInt.
        ''' </summary>
        Private m_lngRetirementAge As Long

        Private m_strCm_strientTypeID As Long
        Private m_strFirst2 As String
        Private m_strFirst3 As String
        Private m_strMaidenName As String
        Private m_strIDDocumentNumber As String
        Private m_strReportName As String
        Private m_strSalutation As String

        ''' <summary>
        ''' Smoking details are loaded from the SmokerType_ID, TobaccoType_ID and TobaccoCount
        ''' columns of T_Contact and are saved with the main record, not with any of the group
        ''' procedures.
        ''' </summary>
        Private m_lngSmokerType_ID As Long
        Private m_lngTobaccoType_ID As Long
        Private m_lngTobaccoCount As Long

        ''' <summary>
        ''' Contact and review scheduling fields. The two reason strings are sent as VarChar(16)
        ''' parameters, so their lengths are bounded by that size on save.
        ''' </summary>
        Private m_dtmLastContact As DateTime
        Private m_dtmNextContact As DateTime
        Private m_dtmReviewDate As DateTime
        Private m_strReasonContact As String
        Private m_strReasonReview As String
        Private m_lngNationalityID As Long
        Private m_lngReligionID As Long
        Private m_lngLeadSourceID As Long
        Private m_lngRace_ID As Long
        ''' <summary>
        ''' The three banking flags are read from T_Contact bit columns and sent back as Bit
        ''' parameters by both the insert and the update procedure.
        ''' </summary>
        Private m_blnTelephoneBanking As Boolean
        Private m_blnInternetBanking As Boolean
        Private m_blnOffShoreBanking As Boolean
        Private m_dtmSmokerDateStopped As DateTime

        'Employment tab items
        Private m_lngCoYrs As Long
        ''' <summary>
        ''' Employment values are assigned only through setters that raise m_blnEmploymentDirty
        ''' rather than IsDirty. Changing them alone therefore does not trigger
        ''' cs4_UpdateIndividual; Update saves them through UpdateIndividualEmploymentDetails
        ''' instead.
        ''' </summary>
        Private m_strDepartment As String
        Private m_strDivision As String
        Private m_strTraining As String
        Private m_strPosID As String
        Private m_strGrade As String
        Private m_dtmSalaryRev As DateTime
        Private m_strTaxNo As String
        Private m_strTaxOffice As String
        Private m_strOccupation As String
        Private m_lngEducationID As Long
        Private m_blnStateEmployee As Boolean
        Private m_strWorkGroupNo As String
        Private m_strWorkSiteName As String
        Private m_strSuburb As String
        Private m_strNicheDescription As String
        ''' <summary>
        ''' Declared as Integer, matching the Integer MarketSegment property and the Int parameter
        ''' of the employment procedure. It is loaded from the MarketSegment_ID column.
        ''' </summary>
        Private m_lngMarketSegment As Integer

        'Marital Status Tab
        Private m_blnMarried As Boolean
        ''' <summary>
        ''' The marital fields below are set only through setters that raise
        ''' m_blnMaritalStatusDirty. Update sends them with UpdateIndividualMaritalStatus after the
        ''' main record has been saved.
        ''' </summary>
        Private m_lngMaritalType As Long
        Private m_dtmWeddingDate As DateTime
        Private m_strName As String
        Private m_blnSeparated As Boolean

        'Part time activities
        Private m_strAvocation1 As String
        ''' <summary>
        ''' The avocation texts are set through setters that raise m_blnPartTimeActivitiesDirty.
        ''' Each is sent as a VarChar(100) parameter by UpdateIndividualPartTimeActivities.
        ''' </summary>
        Private m_strAvocation2 As String
        Private m_strAvocation3 As String
        Private m_strAvocation4 As String

        'Dirty flags to handle seperate updates
        Private m_blnMaritalStatusDirty As Boolean
        ''' <summary>
        ''' The three group flags start out False and are raised by their groups' setters. Refresh
        ''' clears them together after a successful load, and Update clears them one at a time after
        ''' each group save it attempts.
        ''' </summary>
        Private m_blnEmploymentDirty As Boolean
        Private m_blnPartTimeActivitiesDirty As Boolean
        Private m_dtmVerifiedHomeAffairsIDError As DateTime

        ''' <summary>
        ''' Setting this marks the main record dirty, so the next Update resends the whole record
        ''' through the insert or update procedure depending on ClassMode.
        ''' </summary>
        Public Property VerifiedHomeAffairsIDError() As DateTime
            Get
                Return m_dtmVerifiedHomeAffairsIDError
            End Get
            Set(ByVal Value As DateTime)
                m_dtmVerifiedHomeAffairsIDError = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Maps to T_Client.Name, which GetIndividual returns aliased as Surname. The setter
        ''' replaces Nothing with an empty string and trims, so "  Smith " is stored as "Smith", and
        ''' it flags the main record for saving.
        ''' </summary>
        Public Property Surname() As String
            Get
                Return m_strSurname
            End Get
            Set(ByVal Value As String)
                ' The Nothing test inside IIf is what keeps Trim from being called on a null
                ' reference. Both IIf branches are evaluated, which has no side effects here.
                m_strSurname = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Sent as a VarChar(6) parameter, so a value such as "ABCDEFG" exceeds the declared
        ''' parameter size. It is also a LIKE criterion in GetIndividual.
        ''' </summary>
        Public Property Initials() As String
            Get
                Return m_strInitials
            End Get
            Set(ByVal Value As String)
                m_strInitials = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' First given name, read from T_Contact.First1 and sent as VarChar(25). SearchIndividual
        ''' takes its own FirstName argument instead of reading this property.
        ''' </summary>
        Public Property First1() As String
            Get
                Return m_strFirst1
            End Get
            Set(ByVal Value As String)
                m_strFirst1 = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read from T_Contact.KnownAs and sent as VarChar(30) by both the insert and the update
        ''' procedure.
        ''' </summary>
        Public Property KnownAs() As String
            Get
                Return m_strKnownAs
            End Get
            Set(ByVal Value As String)
                m_strKnownAs = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        Public Property TitleID() As Long
            Get
                Return m_lngTitleID
            End Get
            Set(ByVal Value As Long)
                m_lngTitleID = Value
                Me.IsDirty = True
            End Set
        End Property

        Public Property GenderID() As Long
            Get
                Return m_lngGenderID
            End Get
            Set(ByVal Value As Long)
                m_lngGenderID = Value
                Me.IsDirty = True
            End Set
        End Property

        Public Property PrefferedMailID() As Long
            Get
                Return m_lngPrefferedMailID
            End Get
            Set(ByVal Value As Long)
                m_lngPrefferedMailID = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Loaded from T_Contact.DOB, aliased as DateOfBirth. If it is left unassigned it holds
        ''' DateTime.MinValue, which GetIndividual's search treats as "no date given".
        ''' </summary>
        Public Property DateOfBirth() As DateTime
            Get
                Return m_dtmDateOfBirth
            End Get
            Set(ByVal Value As DateTime)
                m_dtmDateOfBirth = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read from the RetAge column. Update narrows it with CShort, so a stored value above
        ''' 32767 raises an OverflowException before saving; the procedures then receive it as a
        ''' TinyInt.
        ''' </summary>
        Public Property RetirementAge() As Long
            Get
                Return m_lngRetirementAge
            End Get
            Set(ByVal Value As Long)
                m_lngRetirementAge = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Second given name, trimmed and sent as VarChar(25) like First1.
        ''' </summary>
        Public Property First2() As String
            Get
                Return m_strFirst2
            End Get
            Set(ByVal Value As String)
                m_strFirst2 = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Third given name, trimmed and sent as VarChar(25) like First1.
        ''' </summary>
        Public Property First3() As String
            Get
                Return m_strFirst3
            End Get
            Set(ByVal Value As String)
                m_strFirst3 = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read from T_Contact.MaidenName and sent as VarChar(30). It is also one of
        ''' GetIndividual's LIKE criteria.
        ''' </summary>
        Public Property MaidenName() As String
            Get
                Return m_strMaidenName
            End Get
            Set(ByVal Value As String)
                m_strMaidenName = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Loaded from T_Contact.ID, aliased as IDDocumentNumber so that it does not clash with the
        ''' CLID column aliased as ID. It is sent as VarChar(20).
        ''' </summary>
        Public Property IDDocumentNumber() As String
            Get
                Return m_strIDDocumentNumber
            End Get
            Set(ByVal Value As String)
                m_strIDDocumentNumber = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read from T_Contact.ReportName and sent as VarChar(50).
        ''' </summary>
        Public Property ReportName() As String
            Get
                Return m_strReportName
            End Get
            Set(ByVal Value As String)
                m_strReportName = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read from T_Contact.Salutation and sent as VarChar(100), the widest of the name-related
        ''' parameters.
        ''' </summary>
        Public Property Salutation() As String
            Get
                Return m_strSalutation
            End Get
            Set(ByVal Value As String)
                m_strSalutation = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        Public Property SmokerTypeID() As Long
            Get
                Return m_lngSmokerType_ID
            End Get
            Set(ByVal Value As Long)
                m_lngSmokerType_ID = Value
                Me.IsDirty = True
            End Set
        End Property

        Public Property TobaccoTypeID() As Long
            Get
                Return m_lngTobaccoType_ID
            End Get
            Set(ByVal Value As Long)
                m_lngTobaccoType_ID = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Held as Long but narrowed with CInt in Update and sent as Int. An unloaded value is 0.
        ''' </summary>
        Public Property TobaccoCount() As Long
            Get
                Return m_lngTobaccoCount
            End Get
            Set(ByVal Value As Long)
                m_lngTobaccoCount = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Date of the last contact. It is saved with the main record, and an unassigned value
        ''' travels as DateTime.MinValue.
        ''' </summary>
        Public Property LastContact() As DateTime
            Get
                Return m_dtmLastContact
            End Get
            Set(ByVal Value As DateTime)
                m_dtmLastContact = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Scheduled next contact date. It is saved with the main record.
        ''' </summary>
        Public Property NextContact() As DateTime
            Get
                Return m_dtmNextContact
            End Get
            Set(ByVal Value As DateTime)
                m_dtmNextContact = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Review date. It pairs with ReasonReview and is saved with the main record.
        ''' </summary>
        Public Property ReviewDate() As DateTime
            Get
                Return m_dtmReviewDate
            End Get
            Set(ByVal Value As DateTime)
                m_dtmReviewDate = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Reason text for the next contact, trimmed and sent as VarChar(16).
        ''' </summary>
        Public Property ReasonContact() As String
            Get
                Return m_strReasonContact
            End Get
            Set(ByVal Value As String)
                m_strReasonContact = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Reason text for the review, trimmed and sent as VarChar(16).
        ''' </summary>
        Public Property ReasonReview() As String
            Get
                Return m_strReasonReview
            End Get
            Set(ByVal Value As String)
                m_strReasonReview = CType(IIf(Value Is Nothing, "", Value), String).Trim
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read-only: only SetPropertyValues assigns the field, and it does so directly, so loading
        ''' it never raises IsDirty.
        ''' </summary>
        Public ReadOnly Property LastUpdateDate() As DateTime
            Get
                Return m_dtmLastUpdateDate
            End Get
        End Property

        Public Property NationalityID() As Long
            Get
                Return m_lngNationalityID
            End Get
            Set(ByVal Value As Long)
                m_lngNationalityID = Value
                Me.IsDirty = True
            End Set
        End Property

        Public Property ReligionID() As Long
            Get
                Return m_lngReligionID
            End Get
            Set(ByVal Value As Long)
                m_lngReligionID = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Loaded from LeadSource_ID and sent under the same name.
        ''' </summary>
        Public Property LeadSourceID() As Long
            Get
                Return m_lngLeadSourceID
            End Get
            Set(ByVal Value As Long)
                m_lngLeadSourceID = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Loaded from Race_ID and sent under the same name.
        ''' </summary>
        Public Property RaceID() As Long
            Get
                Return m_lngRace_ID
            End Get
            Set(ByVal Value As Long)
                m_lngRace_ID = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Bit flag read from T_Contact.TelephoneBanking. Setting it marks the main record dirty.
        ''' </summary>
        Public Property TelephoneBanking() As Boolean
            Get
                Return m_blnTelephoneBanking
            End Get
            Set(ByVal Value As Boolean)
                m_blnTelephoneBanking = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Bit flag read from T_Contact.InternetBanking.
        ''' </summary>
        Public Property InternetBanking() As Boolean
            Get
                Return m_blnInternetBanking
            End Get
            Set(ByVal Value As Boolean)
                m_blnInternetBanking = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Bit flag read from the OffshoreBanking column of T_Contact.
        ''' </summary>
        Public Property OffShoreBanking() As Boolean
            Get
                Return m_blnOffShoreBanking
            End Get
            Set(ByVal Value As Boolean)
                m_blnOffShoreBanking = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Date the person stopped smoking. It is sent with the main record alongside SmokerTypeID.
        ''' </summary>
        Public Property SmokerDateStopped() As DateTime
            Get
                Return m_dtmSmokerDateStopped
            End Get
            Set(ByVal Value As DateTime)
                m_dtmSmokerDateStopped = Value
                Me.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Read from T_ClientCo.CoYrs and sent as a TinyInt. This and the other employment
        ''' properties raise only the employment flag.
        ''' </summary>
        Public Property CoYrs() As Long
            Get
                ' The getter clamps negatives without changing the stored field. For example, a
                ' stored -3 reads as 0, so UpdateIndividualEmploymentDetails receives 0.
                Return CType(IIf(m_lngCoYrs < 0, 0, m_lngCoYrs), Long)
            End Get
            Set(ByVal Value As Long)
                m_lngCoYrs = Value
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Department text from T_ClientCo, sent as VarChar(50).
        ''' </summary>
        Public Property Department() As String
            Get
                Return m_strDepartment
            End Get
            Set(ByVal Value As String)
                m_strDepartment = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Division text from T_ClientCo, sent as VarChar(50).
        ''' </summary>
        Public Property Division() As String
            Get
                Return m_strDivision
            End Get
            Set(ByVal Value As String)
                m_strDivision = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Training text from T_ClientCo, sent as VarChar(50).
        ''' </summary>
        Public Property Training() As String
            Get
                Return m_strTraining
            End Get
            Set(ByVal Value As String)
                m_strTraining = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Stored as a string, although it is loaded with ToString from Pos_ID and sent with the
        ''' extra True argument that the Int lookup IDs also use.
        ''' </summary>
        Public Property PosID() As String
            Get
                Return m_strPosID
            End Get
            Set(ByVal Value As String)
                m_strPosID = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Grade text, sent as VarChar(10), the shortest of the employment text parameters.
        ''' </summary>
        Public Property Grade() As String
            Get
                Return m_strGrade
            End Get
            Set(ByVal Value As String)
                m_strGrade = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Salary review date from T_ClientCo.SalaryRev, sent as DateTime.
        ''' </summary>
        Public Property SalaryRev() As DateTime
            Get
                Return m_dtmSalaryRev
            End Get
            Set(ByVal Value As DateTime)
                m_dtmSalaryRev = Value
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Tax number, sent as VarChar(20).
        ''' </summary>
        Public Property TaxNo() As String
            Get
                Return m_strTaxNo
            End Get
            Set(ByVal Value As String)
                m_strTaxNo = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Tax office, sent as VarChar(30).
        ''' </summary>
        Public Property TaxOffice() As String
            Get
                Return m_strTaxOffice
            End Get
            Set(ByVal Value As String)
                m_strTaxOffice = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Occupation text, sent as VarChar(100).
        ''' </summary>
        Public Property Occupation() As String
            Get
                Return m_strOccupation
            End Get
            Set(ByVal Value As String)
                m_strOccupation = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Loaded from Education_ID and narrowed with CInt when Update passes it to the employment
        ''' procedure.
        ''' </summary>
        Public Property EducationID() As Long
            Get
                Return m_lngEducationID
            End Get
            Set(ByVal Value As Long)
                m_lngEducationID = Value
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Bit flag mapped to the fStateEmployee column and parameter.
        ''' </summary>
        Public Property IsStateEmployee() As Boolean
            Get
                Return m_blnStateEmployee
            End Get
            Set(ByVal Value As Boolean)
                m_blnStateEmployee = Value
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Work group number from T_ClientCo.WorkgroupNo, sent as VarChar(50).
        ''' </summary>
        Public Property WorkGroupNo() As String
            Get
                Return m_strWorkGroupNo
            End Get
            Set(ByVal Value As String)
                m_strWorkGroupNo = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' One of three columns that GetIndividual selects only when the database has all three; it
        ''' is sent as VarChar(50).
        ''' </summary>
        Public Property WorkSiteName() As String
            Get
                Return m_strWorkSiteName
            End Get
            Set(ByVal Value As String)
                m_strWorkSiteName = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Second of the optional T_ClientCo columns; it is sent as VarChar(50).
        ''' </summary>
        Public Property Suburb() As String
            Get
                Return m_strSuburb
            End Get
            Set(ByVal Value As String)
                m_strSuburb = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Third of the optional T_ClientCo columns; it is sent as VarChar(50).
        ''' </summary>
        Public Property NicheDescription() As String
            Get
                Return m_strNicheDescription
            End Get
            Set(ByVal Value As String)
                m_strNicheDescription = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Loaded from MarketSegment_ID. The employment procedure's matching optional argument
        ''' defaults to -1 when a caller omits it.
        ''' </summary>
        Public Property MarketSegment() As Integer
            Get
                Return m_lngMarketSegment
            End Get
            Set(ByVal Value As Integer)
                m_lngMarketSegment = Value
                m_blnEmploymentDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Setting this raises only m_blnMaritalStatusDirty, so the main record is not resent for a
        ''' marital change alone.
        ''' </summary>
        Public Property IsMarried() As Boolean
            Get
                Return m_blnMarried
            End Get
            Set(ByVal Value As Boolean)
                m_blnMarried = Value
                m_blnMaritalStatusDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Loaded from Marital_ID, held as Long and narrowed with CInt in Update.
        ''' </summary>
        Public Property MaritalType() As Long
            Get
                Return m_lngMaritalType
            End Get
            Set(ByVal Value As Long)
                m_lngMaritalType = Value
                m_blnMaritalStatusDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Wedding date sent as DateTime with the other marital fields.
        ''' </summary>
        Public Property WeddingDate() As DateTime
            Get
                Return m_dtmWeddingDate
            End Get
            Set(ByVal Value As DateTime)
                m_dtmWeddingDate = Value
                m_blnMaritalStatusDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Bit flag saved with the other marital fields.
        ''' </summary>
        Public Property IsSeparated() As Boolean
            Get
                Return m_blnSeparated
            End Get
            Set(ByVal Value As Boolean)
                m_blnSeparated = Value
                m_blnMaritalStatusDirty = True
            End Set
        End Property

        ''' <summary>
        ''' First of four free-text activities. Each setter trims its value and raises the part-time
        ''' activities flag.
        ''' </summary>
        Public Property Avocation1() As String
            Get
                Return m_strAvocation1
            End Get
            Set(ByVal Value As String)
                m_strAvocation1 = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnPartTimeActivitiesDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Second activity text, saved only through UpdateIndividualPartTimeActivities.
        ''' </summary>
        Public Property Avocation2() As String
            Get
                Return m_strAvocation2
            End Get
            Set(ByVal Value As String)
                m_strAvocation2 = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnPartTimeActivitiesDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Third activity text.
        ''' </summary>
        Public Property Avocation3() As String
            Get
                Return m_strAvocation3
            End Get
            Set(ByVal Value As String)
                m_strAvocation3 = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnPartTimeActivitiesDirty = True
            End Set
        End Property

        ''' <summary>
        ''' Fourth activity text.
        ''' </summary>
        Public Property Avocation4() As String
            Get
                Return m_strAvocation4
            End Get
            Set(ByVal Value As String)
                m_strAvocation4 = CType(IIf(Value Is Nothing, "", Value), String).Trim
                m_blnPartTimeActivitiesDirty = True
            End Set
        End Property

        Public Function CreateIndividual2(ByVal Surname As String, _
                                          ByVal RecordType_ID As Integer, _
                                          ByVal UserGroupCLID As String, _
                                          Optional ByVal Initials As String = "", _
                                          Optional ByVal First1 As String = "", _
                                          Optional ByVal KnownAs As String = "", _
                                          Optional ByVal Title_ID As Integer = -1, _
                                          Optional ByVal Gender_ID As Integer = -1, _
                                          Optional ByVal Language_ID As Integer = -1, _
                                          Optional ByVal PrefferedMail_ID As Integer = -1, _
                                          Optional ByVal DateOfBirth As DateTime = Nothing, _
                                          Optional ByVal RetirementAge As Int16 = Nothing, _
                                          Optional ByVal ClientType_ID As Integer = Nothing, _
                                          Optional ByVal PrimaryRecord As Boolean = Nothing, _
                                          Optional ByVal First2 As String = "", _
                                          Optional ByVal First3 As String = "", _
                                          Optional ByVal MaidenName As String = "", _
                                          Optional ByVal ReferenceNumber As String = "", _
                                          Optional ByVal ClientCode As String = "", _
                                          Optional ByVal CommRecipient As Boolean = False, _
                                          Optional ByVal ClientCurrency As String = "", _
                                          Optional ByVal IDDocumentNumber As String = "", _
                                          Optional ByVal ReportName As String = "", _
                                          Optional ByVal Salutation As String = "", _
                                          Optional ByVal SmokerType_ID As Integer = -1, _
                                          Optional ByVal SmokerDateStopped As DateTime = Nothing, _
                                          Optional ByVal TobaccoType_ID As Integer = -1, _
                                          Optional ByVal TobaccoCount As Integer = Nothing, _
                                          Optional ByVal LastContact As DateTime = Nothing, _
                                          Optional ByVal NextContact As DateTime = Nothing, _
                                          Optional ByVal ReviewDate As DateTime = Nothing, _
                                          Optional ByVal ReasonContact As String = "", _
                                          Optional ByVal ReasonReview As String = "", _
                                          Optional ByVal LastUpdateDate As DateTime = Nothing, _
                                          Optional ByVal Nationality_ID As Integer = -1, _
                                          Optional ByVal Religion_ID As Integer = -1, _
                                          Optional ByVal LeadSource_ID As Integer = -1, _
                                          Optional ByVal Race_ID As Integer = -1, _
                                          Optional ByVal TelephoneBanking As Boolean = Nothing, _
                                          Optional ByVal InternetBanking As Boolean = Nothing, _
                                          Optional ByVal OffshoreBanking As Boolean = Nothing, _
                                          Optional ByVal Rem_CLID As String = "", _
                                          Optional ByVal VerifiedHomeAffairsIDError As DateTime = Nothing) As String

            ' Stays empty unless CreateIndividual returns True.
            Dim strCLID As String = ""

            Try
                Dim cls As String = ""

                ' cls is passed ByRef and receives the CLID column of the insert's result set. The
                ' optional arguments keep CreateIndividual's defaults because they are forwarded
                ' one for one.
                If Me.CreateIndividual(cls, Surname, RecordType_ID, UserGroupCLID, Initials, First1, KnownAs, Title_ID, Gender_ID, Language_ID, _
                                           PrefferedMail_ID, DateOfBirth, RetirementAge, ClientType_ID, PrimaryRecord, First2, _
                                           First3, MaidenName, ReferenceNumber, ClientCode, CommRecipient, ClientCurrency, _
                                           IDDocumentNumber, ReportName, Salutation, SmokerType_ID, SmokerDateStopped, TobaccoType_ID, _
                                           TobaccoCount, LastContact, NextContact, ReviewDate, ReasonContact, ReasonReview, _
                                           LastUpdateDate, Nationality_ID, Religion_ID, LeadSource_ID, Race_ID, TelephoneBanking, InternetBanking, OffshoreBanking, Rem_CLID, VerifiedHomeAffairsIDError) Then

                    strCLID = cls
                End If

            Catch ex As Exception
                ' Rethrowing as a new plain Exception whose message is the full ToString of the
                ' original keeps the inner stack trace as text but drops the original type.
                ' Callers can therefore catch only Exception, and the same pattern appears in the
                ' methods below.
                Throw New Exception(ex.ToString)
            Finally

            End Try

            Return strCLID

        End Function

        ''' <summary>
        ''' Creates a new indiual
        ''' </summary>
        ''' <param name="ID">Out: Created CLID</param>
        ''' <param name="Surname">db: Surname</param>
        ''' <param name="Initials">db: Initials</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CreateIndividual(ByRef ID As String, _
                                          ByVal Surname As String, _
                                          ByVal RecordType_ID As Integer, _
                                          ByVal UserGroupCLID As String, _
                                          Optional ByVal Initials As String = "", _
                                          Optional ByVal First1 As String = "", _
                                          Optional ByVal KnownAs As String = "", _
                                          Optional ByVal Title_ID As Integer = -1, _
                                          Optional ByVal Gender_ID As Integer = -1, _
                                          Optional ByVal Language_ID As Integer = -1, _
                                          Optional ByVal PrefferedMail_ID As Integer = -1, _
                                          Optional ByVal DateOfBirth As DateTime = Nothing, _
                                          Optional ByVal RetirementAge As Int16 = Nothing, _
                                          Optional ByVal ClientType_ID As Integer = Nothing, _
                                          Optional ByVal PrimaryRecord As Boolean = Nothing, _
                                          Optional ByVal First2 As String = "", _
                                          Optional ByVal First3 As String = "", _
                                          Optional ByVal MaidenName As String = "", _
                                          Optional ByVal ReferenceNumber As String = "", _
                                          Optional ByVal ClientCode As String = "", _
                                          Optional ByVal CommRecipient As Boolean = False, _
                                          Optional ByVal ClientCurrency As String = "", _
                                          Optional ByVal IDDocumentNumber As String = "", _
                                          Optional ByVal ReportName As String = "", _
                                          Optional ByVal Salutation As String = "", _
                                          Optional ByVal SmokerType_ID As Integer = -1, _
                                          Optional ByVal SmokerDateStopped As DateTime = Nothing, _
                                          Optional ByVal TobaccoType_ID As Integer = -1, _
                                          Optional ByVal TobaccoCount As Integer = Nothing, _
                                          Optional ByVal LastContact As DateTime = Nothing, _
                                          Optional ByVal NextContact As DateTime = Nothing, _
                                          Optional ByVal ReviewDate As DateTime = Nothing, _
                                          Optional ByVal ReasonContact As String = "", _
                                          Optional ByVal ReasonReview As String = "", _
                                          Optional ByVal LastUpdateDate As DateTime = Nothing, _
                                          Optional ByVal Nationality_ID As Integer = -1, _
                                          Optional ByVal Religion_ID As Integer = -1, _
                                          Optional ByVal LeadSource_ID As Integer = -1, _
                                          Optional ByVal Race_ID As Integer = -1, _
                                          Optional ByVal TelephoneBanking As Boolean = Nothing, _
                                          Optional ByVal InternetBanking As Boolean = Nothing, _
                                          Optional ByVal OffshoreBanking As Boolean = Nothing, _
                                          Optional ByVal Rem_CLID As String = "", _
                                          Optional ByVal VerifiedHomeAffairsIDError As DateTime = Nothing) As Boolean
            '//Create the client
            Dim objDataSet As DataSet = Nothing
            ' Both flags start as False. blnRet becomes True only after InsertData reports
            ' success, so a failure that InsertData reports without throwing yields False.
            Dim blnSuccess As Boolean = Nothing
            Dim blnRet As Boolean = Nothing

            ' This group check runs before the Try block, so its exception reaches the caller
            ' unwrapped. A blank UserGroupCLID skips the check and falls back to the login's
            ' parent CLID further down. UserGroupCLID itself must not be Nothing, since Trim is
            ' called on it.
            If UserGroupCLID.Trim.Length > 0 Then
                If (Not Me.ValidateGroupIDForInsert(UserGroupCLID)) Then
                    Throw New Exception("You are trying to add a client into a usergroup that is not valid. Contact your systems admisitrator.")
                End If
            End If

            Try
                With SQLFunctions
                    ' Allocates 44 parameter slots, indexes 0 to 43. The count must equal the
                    ' highest index used below plus one whenever a parameter is added or removed.
                    InitializeIDbDataParamters(44)
                    ' Only the SQL provider case fills the parameter slots; the InsertData call
                    ' below follows regardless of ProviderType.
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            ' The ByRef ID is sent as @CLID, and the same variable is later
                            ' overwritten with the CLID read back from the result.
                            IDBDataParameter(0) = InitializeParameter("@CLID", SqlDbType.VarChar, 50, ID)
                            IDBDataParameter(1) = InitializeParameter("@Surname", SqlDbType.VarChar, 50, Surname)
                            IDBDataParameter(2) = InitializeParameter("@Initials", SqlDbType.VarChar, 6, Initials)
                            IDBDataParameter(3) = InitializeParameter("@First1", SqlDbType.VarChar, 25, First1)
                            IDBDataParameter(4) = InitializeParameter("@KnownAs", SqlDbType.VarChar, 30, KnownAs)
                            IDBDataParameter(5) = InitializeParameter("@Title", SqlDbType.Int, 4, Title_ID, True)
                            IDBDataParameter(6) = InitializeParameter("@Gender", SqlDbType.Int, 4, Gender_ID, True)
                            IDBDataParameter(7) = InitializeParameter("@Language", SqlDbType.Int, 4, Language_ID, True)
                            IDBDataParameter(8) = InitializeParameter("@PrefferedMail", SqlDbType.Int, 4, PrefferedMail_ID, True)
                            ' Date parameters left at their Nothing default carry
                            ' DateTime.MinValue.
                            IDBDataParameter(9) = InitializeParameter("@DateOfBirth", SqlDbType.DateTime, 8, DateOfBirth)
                            ' RetirementAge arrives as Int16 and is declared here as a one-byte
                            ' TinyInt.
                            IDBDataParameter(10) = InitializeParameter("@RetirementAge", SqlDbType.TinyInt, 1, RetirementAge)
                            IDBDataParameter(11) = InitializeParameter("@RecordType", SqlDbType.Int, 4, RecordType_ID, True)
                            IDBDataParameter(12) = InitializeParameter("@ClientType", SqlDbType.Int, 4, ClientType_ID)
                            IDBDataParameter(13) = InitializeParameter("@PrimaryRecord", SqlDbType.Bit, 1, PrimaryRecord)
                            ' IIf evaluates both branches, so GetLoginParentCLID is called even
                            ' when UserGroupCLID is supplied; only the chosen value is sent. For
                            ' example, "   " is blank after Trim and sends the login parent's
                            ' CLID.
                            IDBDataParameter(14) = InitializeParameter("@UserGroupCLID", SqlDbType.VarChar, 255, IIf(UserGroupCLID.Trim.Length > 0, UserGroupCLID, Me.GetLoginParentCLID))
                            IDBDataParameter(15) = InitializeParameter("@First2", SqlDbType.VarChar, 25, First2)
                            IDBDataParameter(16) = InitializeParameter("@First3", SqlDbType.VarChar, 25, First3)
                            IDBDataParameter(17) = InitializeParameter("@MaidenName", SqlDbType.VarChar, 30, MaidenName)
                            IDBDataParameter(18) = InitializeParameter("@ReferenceNumber", SqlDbType.VarChar, 50, ReferenceNumber)
                            IDBDataParameter(19) = InitializeParameter("@ClientCode", SqlDbType.VarChar, 50, ClientCode)
                            IDBDataParameter(20) = InitializeParameter("@CommRecipient", SqlDbType.Bit, 1, CommRecipient)
                            IDBDataParameter(21) = InitializeParameter("@ClientCurrency", SqlDbType.VarChar, 3, ClientCurrency)
                            IDBDataParameter(22) = InitializeParameter("@IDDocumentNumber", SqlDbType.VarChar, 20, IDDocumentNumber)
                            IDBDataParameter(23) = InitializeParameter("@ReportName", SqlDbType.VarChar, 50, ReportName)
                            IDBDataParameter(24) = InitializeParameter("@Salutation", SqlDbType.VarChar, 100, Salutation)
                            IDBDataParameter(25) = InitializeParameter("@SmokerType", SqlDbType.Int, 4, SmokerType_ID, True)
                            IDBDataParameter(26) = InitializeParameter("@SmokerDateStopped", SqlDbType.DateTime, 8, SmokerDateStopped)
                            IDBDataParameter(27) = InitializeParameter("@TobaccoType_ID", SqlDbType.Int, 4, TobaccoType_ID, True)
                            IDBDataParameter(28) = InitializeParameter("@TobaccoCount", SqlDbType.Int, 4, TobaccoCount)
                            IDBDataParameter(29) = InitializeParameter("@LastContact", SqlDbType.DateTime, 8, LastContact)
                            IDBDataParameter(30) = InitializeParameter("@NextContact", SqlDbType.DateTime, 8, NextContact)
                            IDBDataParameter(31) = InitializeParameter("@ReviewDate", SqlDbType.DateTime, 8, ReviewDate)
                            IDBDataParameter(32) = InitializeParameter("@ReasonContact", SqlDbType.VarChar, 16, ReasonContact)
                            IDBDataParameter(33) = InitializeParameter("@ReasonReview", SqlDbType.VarChar, 16, ReasonReview)
                            IDBDataParameter(34) = InitializeParameter("@LastUpdateDate", SqlDbType.DateTime, 8, LastUpdateDate)
                            IDBDataParameter(35) = InitializeParameter("@Nationality", SqlDbType.Int, 4, Nationality_ID, True)
                            IDBDataParameter(36) = InitializeParameter("@Religion", SqlDbType.Int, 4, Religion_ID, True)
                            IDBDataParameter(37) = InitializeParameter("@LeadSource_ID", SqlDbType.Int, 4, LeadSource_ID, True)
                            IDBDataParameter(38) = InitializeParameter("@Race_ID", SqlDbType.Int, 4, Race_ID, True)
                            IDBDataParameter(39) = InitializeParameter("@TelephoneBanking", SqlDbType.Bit, 1, TelephoneBanking)
                            IDBDataParameter(40) = InitializeParameter("@InternetBanking", SqlDbType.Bit, 1, InternetBanking)
                            IDBDataParameter(41) = InitializeParameter("@OffshoreBanking", SqlDbType.Bit, 1, OffshoreBanking)
                            IDBDataParameter(42) = InitializeParameter("@Rem_CLID", SqlDbType.VarChar, 20, Rem_CLID)
                            ' Sent as SmallDateTime with size 4, unlike the other dates, which use
                            ' DateTime with size 8.
                            IDBDataParameter(43) = InitializeParameter("@VerHmAffIDErr", SqlDbType.SmallDateTime, 4, VerifiedHomeAffairsIDError)
                    End Select

                    ' UseTransactions selects the InsertData overload without a Token; otherwise
                    ' the Token overload runs. The data methods below use the same switch.
                    If UseTransactions Then
                        blnSuccess = InsertData(CommandType.StoredProcedure, "cs4_InsertIndividual", IDBDataParameter, objDataSet)
                    Else
                        blnSuccess = InsertData(Token, CommandType.StoredProcedure, "cs4_InsertIndividual", IDBDataParameter, objDataSet)
                    End If

                    ' On success, the new CLID is copied from the CLID column of the returned
                    ' DataSet into the ByRef ID. If no rows come back, ID keeps its input value
                    ' and the method still returns True.
                    If blnSuccess Then
                        If .HasData(objDataSet) Then
                            ID = .GetFieldValue(objDataSet, "CLID").ToString
                        End If
                        blnRet = True
                    End If
                End With

            Catch ex As Exception
                ' Wraps the exception as described for CreateIndividual2, so a failure inside
                ' InsertData surfaces as a plain Exception.
                Throw New Exception(ex.ToString)
            Finally

            End Try

            Return (blnRet)

        End Function

        ''' <summary>
        ''' Retrieves a individual by it's CLID
        ''' </summary>
        ''' <param name="GroupCLID">Group CLID</param>
        ''' <param name="ID">The CLID of the individual to retrieve</param>
        ''' <returns>DataSet</returns>
        ''' <remarks></remarks>
        Public Function GetIndividual( _
                        ByVal GroupCLID As String, _
                        Optional ByVal ID As String = "", _
                        Optional ByVal Surname As String = "", _
                        Optional ByVal Initials As String = "", _
                        Optional ByVal DateOfBirth As DateTime = Nothing, _
                        Optional ByVal MaidenName As String = "", _
                        Optional ByVal ReferenceNumber As String = "", _
                        Optional ByVal IDDocumentNumber As String = "") As DataSet

            ' The DataSet is returned as built, including when it holds no rows.
            Dim objDataSet As DataSet = Nothing
            Dim strSQL As String
            Dim blnRemCLIDFieldMissing As Boolean
            Dim blnWorksiteDescriptionExists As Boolean
            Dim blnSuburbFieldExists As Boolean
            Dim blnNicheDescriptionFieldExists As Boolean

            ' This check sits outside the Try block, so it throws unwrapped. It applies even when
            ' UseTransactions would choose the GetDataSet overload that takes no Token.
            If Me.Token.Trim.Length = 0 Then Throw New Exception("Class needs to be instantiated with a token before method can be used.")

            Try
                With SQLFunctions

                    ' Each CheckifFieldExists call probes the schema so the query names Rem_CLID
                    ' and the three optional T_ClientCo columns only where the connected database
                    ' has them. The probes run on every call, before the query itself.
                    blnRemCLIDFieldMissing = Not CheckifFieldExists(Token, LogTrace, "T_Client", "Rem_CLID")
                    blnWorksiteDescriptionExists = CheckifFieldExists(Token, LogTrace, "T_ClientCo", "WorksiteName")
                    blnSuburbFieldExists = CheckifFieldExists(Token, LogTrace, "T_ClientCo", "Suburb")
                    blnNicheDescriptionFieldExists = CheckifFieldExists(Token, LogTrace, "T_ClientCo", "NicheDescription")


                    ' When T_Client lacks Rem_CLID, the result set has no Rem_CLID column. The two
                    ' branches differ only in that column.
                    If blnRemCLIDFieldMissing Then
                        strSQL = "SELECT T_Client.CLID As ID,T_Client.Name AS Surname,T_Contact.Initials,"
                    Else
                        strSQL = "SELECT T_Client.CLID As ID,T_Client.Name AS Surname,T_Contact.Initials, T_Client.Rem_CLID,"
                    End If

                    ' These aliases are the names SetPropertyValues reads back: Name becomes
                    ' Surname, DOB becomes DateOfBirth, T_Contact.ID becomes IDDocumentNumber,
                    ' SexType_ID becomes Gender_ID, RefNum becomes ReferenceNumber, and
                    ' fPrimaryRecord becomes PrimaryRecord. Renaming a column or alias here means
                    ' changing the matching GetFieldValue call as well.
                    strSQL &= "T_Contact.First1,T_Contact.First2,T_Contact.First3,T_Contact.KnownAs,T_Contact.MaidenName,T_Contact.DOB AS DateOfBirth, T_Contact.ID AS IDDocumentNumber,T_Contact.SexType_ID AS Gender_ID,T_Client.RefNum AS ReferenceNumber,T_Contact.Language_ID,T_Contact.ReportName,T_Contact.PreferredMail_ID,T_Contact.Salutation,T_Contact.Nationality_ID " & _
                    ",T_Contact.Religion_ID ,T_Contact.SmokerType_ID , T_Contact.SmokerDateStopped, T_Contact.TobaccoType_ID, T_Contact.TobaccoCount, T_Contact.Title_ID , T_Contact.RetAge " & _
                    ",T_Contact.LastContact, T_Contact.NextContact, T_Contact.ReviewDate,T_Contact.ReasonContact, T_Contact.ReasonReview, T_Contact.LastUpdateDate,T_Contact.LeadSource_ID, T_Contact.Race_ID, T_Contact.TelephoneBanking, T_Contact.InternetBanking, T_Contact.OffshoreBanking" & _
                    ", T_Client.fPrimaryRecord AS PrimaryRecord, T_Client.RecordType_ID,  T_Client.DisplayName, T_Client.ClientType_ID, T_Client.ClientCurrency, T_Client.ClientCode, T_Client.fCommRecipient, T_ClientCo.CoYrs, T_ClientCo.Division, T_ClientCo.Department, T_ClientCo.Pos_ID, T_ClientCo.Training" & _
                    ", T_ClientCo.Grade, T_ClientCo.SalaryRev, T_ClientCo.TaxNo, T_ClientCo.TaxOffice, T_ClientCo.Occupation, T_ClientCo.Education_ID, T_ClientCo.fStateEmployee " & _
                    ", T_ClientCo.WorkgroupNo, T_ClientCo.MarketSegment_ID, T_Contact.Avocation1, T_Contact.Avocation2, T_Contact.Avocation3, T_Contact.Avocation4, T_Contact.Married" & _
                    ", T_Contact.Marital_ID, T_Contact.WeddingDate, T_Contact.Separated,T_Client.ClientType_ID, T_Client.ClientCode, T_Client.ClientCurrency, T_Client.fCommRecipient,T_Contact.VerifedHomeAffairsIDError"

                    ' The three optional columns are added as a set. For example, if WorksiteName
                    ' and Suburb exist but NicheDescription does not, none of the three is
                    ' selected.
                    If blnWorksiteDescriptionExists And blnSuburbFieldExists And blnNicheDescriptionFieldExists Then
                        strSQL &= ", T_ClientCo.WorksiteName, T_ClientCo.Suburb, T_ClientCo.NicheDescription "
                    End If

                    ' T_Contact is inner-joined, so a client without a contact row is not
                    ' returned. T_ClientCo is left-joined, so clients without employment rows
                    ' still come back with nulls there. Rows with fdelete set to 1, rows whose
                    ' RecordType_ID is 7, 15 or 16, and rows outside GroupCLID are excluded.
                    strSQL &= " FROM T_Client " & _
                    "INNER JOIN T_Contact ON T_Client.CLID = T_Contact.CLID LEFT OUTER JOIN " & _
                    "T_ClientCo ON T_Client.CLID = T_ClientCo.CLID " & _
                    "WHERE T_Client.fdelete <> 1 AND NOT T_Client.RecordType_ID IN (7,15,16) And T_Client.UserGroup_CLID = " & .PrepareGUIDForSP(GroupCLID)

                    ' A non-empty ID makes the CLID the only extra filter, and Surname, Initials
                    ' and the other criteria are then ignored. Refresh relies on this path.
                    If ID.Trim.Length > 0 Then
                        strSQL &= " And T_Client.CLID = " & .PrepareGUIDForSP(ID)
                    Else
                        ' Each text criterion uses LIKE with the trimmed value as given, so no
                        ' wildcard is added and callers include their own %. Single quotes are
                        ' doubled, so O'Neil appears as O''Neil in the statement.
                        If Surname.Trim.Length > 0 Then
                            strSQL &= " And T_CLient.Name Like '" & Surname.Trim.Replace("'", "''") & "'"
                        End If

                        If Initials.Trim.Length > 0 Then
                            strSQL &= " And T_Contact.Initials Like '" & Initials.Trim.Replace("'", "''") & "'"
                        End If

                        ' The filter is skipped for the default date: CDate of a time-only string
                        ' yields midnight on the first day of year 1, the same value a DateTime
                        ' left at Nothing holds. Any other date is formatted by PrepareDateForSP
                        ' and matched with equality.
                        If IsDate(DateOfBirth) = True And DateOfBirth <> CDate("12:00:00 AM") Then _
                          strSQL &= " And T_Contact.DOB = " & .PrepareDateForSP(DateOfBirth, False)

                        If MaidenName.Trim.Length > 0 Then
                            strSQL &= " And T_Contact.MaidenName Like '" & MaidenName.Trim.Replace("'", "''") & "'"
                        End If

                        If ReferenceNumber.Trim.Length > 0 Then
                            strSQL &= " And T_Client.RefNum Like '" & ReferenceNumber.Trim.Replace("'", "''") & "'"
                        End If

                        If IDDocumentNumber.Trim.Length > 0 Then
                            strSQL &= " And T_Contact.ID Like '" & IDDocumentNumber.Trim.Replace("'", "''") & "'"
                        End If
                    End If

                    ' The result table is named Individual in both branches.
                    If Me.UseTransactions Then
                        objDataSet = GetDataSet(CommandType.Text, strSQL, Nothing, "Individual")
                    Else
                        objDataSet = GetDataSet(Token, CommandType.Text, strSQL, Nothing, "Individual")
                    End If

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally

            End Try

            ' Refresh checks HasData on this result before copying values from it.
            Return objDataSet

        End Function

        ''' <summary>
        ''' Runs cs4_SearchIndividual by first name, surname and an optional date-of-birth range,
        ''' and returns the rows as XML text. Missing names, a reversed range and an empty result
        ''' come back as an XML document with a single Error element rather than as exceptions, so
        ''' callers must inspect the text. Only failures inside data access throw.
        ''' </summary>
        Public Function SearchIndividual(ByVal UserGroupCLID As String, ByVal FirstName As String, ByVal Surname As String, Optional ByVal DateOfBirthStart As DateTime = Nothing, Optional ByVal DateOfBirthEnd As DateTime = Nothing) As String

            Dim strXML As String = ""
            Dim objDataSet As DataSet = Nothing

            Try
                ' A name that is Nothing counts as empty, so two empty or missing names take the
                ' error branch here. Two values made only of spaces are caught by the Trim test.
                If (FirstName Is Nothing OrElse FirstName.Trim.Length = 0) AndAlso (Surname Is Nothing OrElse Surname.Trim.Length = 0) Then

                    strXML = "<XML><Error>No Firstname or Surname supplied for query.</Error></XML>"

                Else

                    ' Comparison binds tighter than Not, and Not tighter than And, so this reads
                    ' as "end supplied and end before start". For example, start 2000-05-01 with
                    ' end 1999-01-01 returns the error, while an omitted end skips the check
                    ' whatever the start.
                    If Not DateOfBirthEnd = Nothing And (DateOfBirthEnd < DateOfBirthStart) Then

                        strXML = "<XML><Error>Date of Birth Start cannot occur after Date of Birth End.</Error></XML>"

                    Else

                        With SQLFunctions
                            ' Five slots for the five procedure parameters. Omitted dates are sent
                            ' as DateTime.MinValue, and the procedure decides how to read them.
                            InitializeIDbDataParamters(5)
                            Select Case ProviderType
                                Case Data.ProviderType.SQL
                                    IDBDataParameter(0) = InitializeParameter("@UserGroupCLID", SqlDbType.VarChar, 255, UserGroupCLID)
                                    IDBDataParameter(1) = InitializeParameter("@FirstName", SqlDbType.VarChar, 255, FirstName)
                                    IDBDataParameter(2) = InitializeParameter("@Surname", SqlDbType.VarChar, 255, Surname)
                                    IDBDataParameter(3) = InitializeParameter("@DOBStart", SqlDbType.DateTime, 8, DateOfBirthStart)
                                    IDBDataParameter(4) = InitializeParameter("@DOBEnd", SqlDbType.DateTime, 8, DateOfBirthEnd)
                            End Select


                            If UseTransactions Then
                                objDataSet = GetDataSet(CommandType.StoredProcedure, "cs4_SearchIndividual", IDBDataParameter, "Individual")
                            Else
                                objDataSet = GetDataSet(Token, CommandType.StoredProcedure, "cs4_SearchIndividual", IDBDataParameter, "Individual")
                            End If

                            ' An empty or missing result takes the else branch and produces the
                            ' "redefine your search" error document.
                            If .HasData(objDataSet) Then

                                ' GetXml names the root element NewDataSet by default. Renaming it
                                ' to XML gives successful results the same root as the error
                                ' replies. The Replace covers the whole text, so a data value
                                ' containing NewDataSet is renamed too.
                                strXML = objDataSet.GetXml.Replace("NewDataSet", "XML")
                                ' Boolean fDelete values serialize as true or false; they are
                                ' rewritten to 1 or 0, so a deleted row reads as fDelete 1 in the
                                ' returned XML.
                                strXML = strXML.Replace("<fDelete>false</fDelete>", "<fDelete>0</fDelete>")
                                strXML = strXML.Replace("<fDelete>true</fDelete>", "<fDelete>1</fDelete>")

                            Else
                                strXML = "<XML><Error>Your search result did not return any data. Please redefine your search.</Error></XML>"
                            End If
                        End With
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally
                ' Clearing the reference is safe here because strXML already holds a string copy
                ' of the content.
                objDataSet = Nothing
            End Try

            Return strXML

        End Function

        ''' <summary>
        ''' Updates the properties of an individual
        ''' </summary>
        ''' <param name="ID">Client CLID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateIndividual(ByVal ID As String, _
                                         ByVal Surname As String, _
                                         ByVal Initials As String, _
                                         ByVal First1 As String, _
                                         ByVal KnownAs As String, _
                                         ByVal Title_ID As Integer, _
                                         ByVal Gender_ID As Integer, _
                                         ByVal Language_ID As Integer, _
                                         ByVal PrefferedMail_ID As Integer, _
                                         ByVal DateOfBirth As DateTime, _
                                         ByVal RetirementAge As Int16, _
                                         ByVal ClientType_ID As Integer, _
                                         ByVal PrimaryRecord As Boolean, _
                                         ByVal First2 As String, _
                                         ByVal First3 As String, _
                                         ByVal MaidenName As String, _
                                         ByVal ReferenceNumber As String, _
                                         ByVal ClientCode As String, _
                                         ByVal CommRecipient As Boolean, _
                                         ByVal ClientCurrency As String, _
                                         ByVal IDDocumentNumber As String, _
                                         ByVal ReportName As String, _
                                         ByVal Salutation As String, _
                                         ByVal SmokerType_ID As Integer, _
                                         ByVal SmokerDateStopped As DateTime, _
                                         ByVal TobaccoType_ID As Integer, _
                                         ByVal TobaccoCount As Integer, _
                                         ByVal LastContact As DateTime, _
                                         ByVal NextContact As DateTime, _
                                         ByVal ReviewDate As DateTime, _
                                         ByVal ReasonContact As String, _
                                         ByVal ReasonReview As String, _
                                         ByVal LastUpdateDate As DateTime, _
                                         ByVal Nationality_ID As Integer, _
                                         ByVal Religion_ID As Integer, _
                                         ByVal LeadSource_ID As Integer, _
                                         ByVal Race_ID As Integer, _
                                         ByVal TelephoneBanking As Boolean, _
                                         ByVal InternetBanking As Boolean, _
                                         ByVal OffshoreBanking As Boolean, _
                                         ByVal Rem_CLID As String, _
                                         ByVal RecordType_ID As Integer, _
                                         Optional ByVal VerifiedHomeAffairsIDError As DateTime = Nothing) As Boolean
            ' Unlike CreateIndividual, every argument except VerifiedHomeAffairsIDError is
            ' required, and RecordType_ID sits near the end of the list. No group check runs here.
            Dim blnRet As Boolean = Nothing

            Try
                With SQLFunctions
                    ' 43 slots: the update list has no @UserGroupCLID, so from @First2 onward each
                    ' index is one lower than its counterpart in CreateIndividual.
                    InitializeIDbDataParamters(43)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            ' @CLID is declared VarChar(255) here, compared with 50 on insert, and
                            ' identifies the row to change.
                            IDBDataParameter(0) = InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            IDBDataParameter(1) = InitializeParameter("@Surname", SqlDbType.VarChar, 50, Surname)
                            IDBDataParameter(2) = InitializeParameter("@Initials", SqlDbType.VarChar, 6, Initials)
                            IDBDataParameter(3) = InitializeParameter("@First1", SqlDbType.VarChar, 25, First1)
                            IDBDataParameter(4) = InitializeParameter("@KnownAs", SqlDbType.VarChar, 30, KnownAs)
                            IDBDataParameter(5) = InitializeParameter("@Title", SqlDbType.Int, 4, Title_ID, True)
                            IDBDataParameter(6) = InitializeParameter("@Gender", SqlDbType.Int, 4, Gender_ID, True)
                            IDBDataParameter(7) = InitializeParameter("@Language", SqlDbType.Int, 4, Language_ID, True)
                            IDBDataParameter(8) = InitializeParameter("@PrefferedMail", SqlDbType.Int, 4, PrefferedMail_ID, True)
                            IDBDataParameter(9) = InitializeParameter("@DateOfBirth", SqlDbType.DateTime, 8, DateOfBirth)
                            IDBDataParameter(10) = InitializeParameter("@RetirementAge", SqlDbType.TinyInt, 1, RetirementAge)
                            ' Named @RecordType_ID here but @RecordType in the insert. Each name
                            ' must match its own procedure's parameter list.
                            IDBDataParameter(11) = InitializeParameter("@RecordType_ID", SqlDbType.Int, 4, RecordType_ID, True)
                            IDBDataParameter(12) = InitializeParameter("@ClientType", SqlDbType.Int, 4, ClientType_ID, True)
                            IDBDataParameter(13) = InitializeParameter("@PrimaryRecord", SqlDbType.Bit, 1, PrimaryRecord)
                            IDBDataParameter(14) = InitializeParameter("@First2", SqlDbType.VarChar, 25, First2)
                            IDBDataParameter(15) = InitializeParameter("@First3", SqlDbType.VarChar, 25, First3)
                            IDBDataParameter(16) = InitializeParameter("@MaidenName", SqlDbType.VarChar, 30, MaidenName)
                            IDBDataParameter(17) = InitializeParameter("@ReferenceNumber", SqlDbType.VarChar, 50, ReferenceNumber)
                            IDBDataParameter(18) = InitializeParameter("@ClientCode", SqlDbType.VarChar, 50, ClientCode)
                            IDBDataParameter(19) = InitializeParameter("@CommRecipient", SqlDbType.Bit, 1, CommRecipient)
                            IDBDataParameter(20) = InitializeParameter("@ClientCurrency", SqlDbType.VarChar, 3, ClientCurrency)
                            IDBDataParameter(21) = InitializeParameter("@IDDocumentNumber", SqlDbType.VarChar, 20, IDDocumentNumber)
                            IDBDataParameter(22) = InitializeParameter("@ReportName", SqlDbType.VarChar, 50, ReportName)
                            IDBDataParameter(23) = InitializeParameter("@Salutation", SqlDbType.VarChar, 100, Salutation)
                            IDBDataParameter(24) = InitializeParameter("@SmokerType", SqlDbType.Int, 4, SmokerType_ID, True)
                            IDBDataParameter(25) = InitializeParameter("@SmokerDateStopped", SqlDbType.DateTime, 8, SmokerDateStopped)
                            IDBDataParameter(26) = InitializeParameter("@TobaccoType_ID", SqlDbType.Int, 4, TobaccoType_ID, True)
                            IDBDataParameter(27) = InitializeParameter("@TobaccoCount", SqlDbType.Int, 4, TobaccoCount)
                            IDBDataParameter(28) = InitializeParameter("@LastContact", SqlDbType.DateTime, 8, LastContact)
                            IDBDataParameter(29) = InitializeParameter("@NextContact", SqlDbType.DateTime, 8, NextContact)
                            IDBDataParameter(30) = InitializeParameter("@ReviewDate", SqlDbType.DateTime, 8, ReviewDate)
                            IDBDataParameter(31) = InitializeParameter("@ReasonContact", SqlDbType.VarChar, 16, ReasonContact)
                            IDBDataParameter(32) = InitializeParameter("@ReasonReview", SqlDbType.VarChar, 16, ReasonReview)
                            IDBDataParameter(33) = InitializeParameter("@LastUpdateDate", SqlDbType.DateTime, 8, LastUpdateDate)
                            IDBDataParameter(34) = InitializeParameter("@Nationality", SqlDbType.Int, 4, Nationality_ID, True)
                            IDBDataParameter(35) = InitializeParameter("@Religion", SqlDbType.Int, 4, Religion_ID, True)
                            IDBDataParameter(36) = InitializeParameter("@LeadSource_ID", SqlDbType.Int, 4, LeadSource_ID, True)
                            IDBDataParameter(37) = InitializeParameter("@Race_ID", SqlDbType.Int, 4, Race_ID, True)
                            IDBDataParameter(38) = InitializeParameter("@TelephoneBanking", SqlDbType.Bit, 1, TelephoneBanking)
                            IDBDataParameter(39) = InitializeParameter("@InternetBanking", SqlDbType.Bit, 1, InternetBanking)
                            IDBDataParameter(40) = InitializeParameter("@OffshoreBanking", SqlDbType.Bit, 1, OffshoreBanking)
                            IDBDataParameter(41) = InitializeParameter("@Rem_CLID", SqlDbType.VarChar, 20, Rem_CLID)
                            IDBDataParameter(42) = InitializeParameter("@VerHmAffIDErr", SqlDbType.SmallDateTime, 4, VerifiedHomeAffairsIDError)
                    End Select

                    ' UpdateData's Boolean is returned as is, so False means the helper reported
                    ' failure without throwing.
                    If UseTransactions Then
                        blnRet = UpdateData(CommandType.StoredProcedure, "cs4_UpdateIndividual", IDBDataParameter)
                    Else
                        blnRet = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateIndividual", IDBDataParameter)
                    End If

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally

            End Try

            Return (blnRet)

        End Function

        ''' <summary>
        ''' Updates the Marital information of an individual
        ''' </summary>
        ''' <param name="ID">Client CLID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateIndividualMaritalStatus(ByVal ID As String, ByVal Married As Boolean, ByVal MaritalType As Integer, ByVal WeddingDate As DateTime, ByVal Separated As Boolean) As Boolean
            ' Saves only the marital fields for the given CLID. Update calls it when
            ' m_blnMaritalStatusDirty is set, but it can also be called directly for an existing
            ' record.
            Dim blnRet As Boolean = Nothing

            Try
                With SQLFunctions
                    ' Five slots, matching the five parameters filled below.
                    InitializeIDbDataParamters(5)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            IDBDataParameter(1) = InitializeParameter("@Married", SqlDbType.Bit, 1, Married)
                            IDBDataParameter(2) = InitializeParameter("@MaritalType", SqlDbType.Int, 4, MaritalType)
                            IDBDataParameter(3) = InitializeParameter("@WeddingDate", SqlDbType.DateTime, 8, WeddingDate)
                            IDBDataParameter(4) = InitializeParameter("@Separated", SqlDbType.Bit, 1, Separated)
                    End Select

                    If UseTransactions Then
                        ' The procedure name is spelled cs4_UpdateIndividualMartitalStatus in both
                        ' branches and must match the database object exactly as spelled.
                        blnRet = UpdateData(CommandType.StoredProcedure, "cs4_UpdateIndividualMartitalStatus", IDBDataParameter)
                    Else
                        blnRet = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateIndividualMartitalStatus", IDBDataParameter)
                    End If

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally

            End Try

            Return (blnRet)

        End Function

        ''' <summary>
        ''' Updates the Partime activity info
        ''' </summary>
        ''' <param name="ID">Client CLID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateIndividualPartTimeActivities(ByVal ID As String, ByVal Avocation1 As String, ByVal Avocation2 As String, ByVal Avocation3 As String, ByVal Avocation4 As String) As Boolean
            ' Saves only the four avocation texts for the given CLID. Update calls it when the
            ' part-time activities flag is set.
            Dim blnRet As Boolean = Nothing

            Try
                With SQLFunctions
                    InitializeIDbDataParamters(5)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            ' Each activity is declared VarChar(100), the same size as the
                            ' matching properties' intended column.
                            IDBDataParameter(1) = InitializeParameter("@Avocation1", SqlDbType.VarChar, 100, Avocation1)
                            IDBDataParameter(2) = InitializeParameter("@Avocation2", SqlDbType.VarChar, 100, Avocation2)
                            IDBDataParameter(3) = InitializeParameter("@Avocation3", SqlDbType.VarChar, 100, Avocation3)
                            IDBDataParameter(4) = InitializeParameter("@Avocation4", SqlDbType.VarChar, 100, Avocation4)
                    End Select

                    If UseTransactions Then
                        ' Like the other group saves, it returns UpdateData's result without
                        ' checking how many rows changed.
                        blnRet = UpdateData(CommandType.StoredProcedure, "cs4_UpdateIndividualPartTimeActivities", IDBDataParameter)
                    Else
                        blnRet = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateIndividualPartTimeActivities", IDBDataParameter)
                    End If

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally

            End Try

            Return (blnRet)

        End Function

        ''' <summary>
        ''' Updates the employment info
        ''' </summary>
        ''' <param name="ID">Client CLID</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function UpdateIndividualEmploymentDetails(ByVal ID As String, _
                                                          ByVal CoYrs As Long, _
                                                          ByVal Division As String, _
                                                          ByVal Department As String, _
                                                          ByVal Pos_ID As String, _
                                                          ByVal Training As String, _
                                                          ByVal Grade As String, _
                                                          ByVal SalaryRev As DateTime, _
                                                          ByVal TaxNo As String, _
                                                          ByVal TaxOffice As String, _
                                                          ByVal Occupation As String, _
                                                          ByVal Education_ID As Integer, _
                                                          ByVal StateEmployee As Boolean, _
                                                          ByVal WorkgroupNo As String, _
                                                          Optional ByVal WorkSiteName As String = "", _
                                                          Optional ByVal Suburb As String = "", _
                                                          Optional ByVal NicheDescription As String = "", _
                                                          Optional ByVal MarketSegment As Integer = -1) As Boolean
            ' Saves the employment group for the given CLID. The last four arguments are optional,
            ' so callers written before those columns existed still compile and send empty strings
            ' and -1.
            Dim blnRet As Boolean = Nothing

            Try
                With SQLFunctions
                    ' 18 slots, indexes 0 to 17, matching the parameters below.
                    InitializeIDbDataParamters(18)
                    Select Case ProviderType
                        Case Data.ProviderType.SQL
                            IDBDataParameter(0) = InitializeParameter("@CLID", SqlDbType.VarChar, 255, ID)
                            ' CoYrs arrives as Long and is declared TinyInt. Update supplies it
                            ' through the clamping getter, so negatives reach here as 0.
                            IDBDataParameter(1) = InitializeParameter("@CoYrs", SqlDbType.TinyInt, 2, CoYrs)
                            IDBDataParameter(2) = InitializeParameter("@Division", SqlDbType.VarChar, 50, Division)
                            IDBDataParameter(3) = InitializeParameter("@Department", SqlDbType.VarChar, 50, Department)
                            ' Pos_ID is a string but is passed with the same extra True argument
                            ' used for the Int lookup IDs.
                            IDBDataParameter(4) = InitializeParameter("@Pos_ID", SqlDbType.VarChar, 50, Pos_ID, True)
                            IDBDataParameter(5) = InitializeParameter("@Training", SqlDbType.VarChar, 50, Training)
                            IDBDataParameter(6) = InitializeParameter("@Grade", SqlDbType.VarChar, 10, Grade)
                            IDBDataParameter(7) = InitializeParameter("@SalaryRev", SqlDbType.DateTime, 8, SalaryRev)
                            IDBDataParameter(8) = InitializeParameter("@TaxNo", SqlDbType.VarChar, 20, TaxNo)
                            IDBDataParameter(9) = InitializeParameter("@TaxOffice", SqlDbType.VarChar, 30, TaxOffice)
                            IDBDataParameter(10) = InitializeParameter("@Occupation", SqlDbType.VarChar, 100, Occupation)
                            IDBDataParameter(11) = InitializeParameter("@Education_ID", SqlDbType.Int, 4, Education_ID, True)
                            IDBDataParameter(12) = InitializeParameter("@fStateEmployee", SqlDbType.Bit, 1, StateEmployee)
                            IDBDataParameter(13) = InitializeParameter("@WorkgroupNo", SqlDbType.VarChar, 50, WorkgroupNo)
                            ' These three optional texts default to empty strings when omitted,
                            ' for example by callers that do not track worksite details.
                            IDBDataParameter(14) = InitializeParameter("@WorkSiteName", SqlDbType.VarChar, 50, WorkSiteName)
                            IDBDataParameter(15) = InitializeParameter("@Suburb", SqlDbType.VarChar, 50, Suburb)
                            IDBDataParameter(16) = InitializeParameter("@NicheDescription", SqlDbType.VarChar, 50, NicheDescription)
                            IDBDataParameter(17) = InitializeParameter("@MarketSegment", SqlDbType.Int, 4, MarketSegment, True)
                    End Select

                    If UseTransactions Then
                        blnRet = UpdateData(CommandType.StoredProcedure, "cs4_UpdateIndividualEmploymentDetails", IDBDataParameter)
                    Else
                        blnRet = UpdateData(Token, CommandType.StoredProcedure, "cs4_UpdateIndividualEmploymentDetails", IDBDataParameter)
                    End If

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally

            End Try

            Return (blnRet)

        End Function

        ''' <summary>
        ''' Assigned values from the dataset to properties
        ''' </summary>
        ''' <param name="objDataSet">Dataset holding the individual recd</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function SetPropertyValues(ByVal objDataSet As DataSet) As Boolean
            ' Copies a GetIndividual result into the object, mostly through the public setters, so
            ' strings are trimmed and Nothing becomes empty. Those setters raise IsDirty and the
            ' three group flags, and this method leaves them raised. A caller that wants a clean
            ' object must clear them afterwards, as Refresh does.
            Dim blnRet As Boolean = Nothing

            Try
                With SQLFunctions
                    ' DisplayName and RecordType_ID are written straight to base-class fields, so
                    ' they do not pass through setters or raise a dirty flag.
                    m_strDisplayName = CType(.GetFieldValue(objDataSet, "DisplayName"), String)
                    m_intRecordTypeID = CType(.GetFieldValue(objDataSet, "RecordType_ID", True), Integer)
                    Surname = CType(.GetFieldValue(objDataSet, "Surname"), String)
                    Initials = CType(.GetFieldValue(objDataSet, "Initials"), String)
                    First1 = CType(.GetFieldValue(objDataSet, "First1"), String)
                    First2 = CType(.GetFieldValue(objDataSet, "First2"), String)
                    First3 = CType(.GetFieldValue(objDataSet, "First3"), String)
                    KnownAs = CType(.GetFieldValue(objDataSet, "KnownAs"), String)
                    ' The field names here must match GetIndividual's aliases and column names.
                    ' For example, PreferredMail_ID is the column spelling, not the property's.
                    TitleID = CType(.GetFieldValue(objDataSet, "Title_ID", True), Long)
                    LanguageID = CType(.GetFieldValue(objDataSet, "Language_ID", True), Long)
                    PrefferedMailID = CType(.GetFieldValue(objDataSet, "PreferredMail_ID", True), Long)
                    DateOfBirth = CType(.GetFieldValue(objDataSet, "DateOfBirth"), DateTime)
                    ' RetAge is converted to Long here and narrowed back to Int16 only when saved.
                    RetirementAge = CType(.GetFieldValue(objDataSet, "RetAge"), Long)
                    ClientType = CType(.GetFieldValue(objDataSet, "ClientType_ID", True), Long)
                    ClientCurrency = CType(.GetFieldValue(objDataSet, "ClientCurrency", True), String)
                    ClientCode = CType(.GetFieldValue(objDataSet, "ClientCode"), String)
                    IsCommRecipient = CType(.GetFieldValue(objDataSet, "fCommRecipient"), Boolean)
                    MaidenName = CType(.GetFieldValue(objDataSet, "MaidenName"), String)
                    ReferenceNumber = CType(.GetFieldValue(objDataSet, "ReferenceNumber"), String)
                    IDDocumentNumber = CType(.GetFieldValue(objDataSet, "IDDocumentNumber"), String)
                    ReportName = CType(.GetFieldValue(objDataSet, "ReportName"), String)
                    Salutation = CType(.GetFieldValue(objDataSet, "Salutation"), String)
                    SmokerTypeID = CType(.GetFieldValue(objDataSet, "SmokerType_ID", True), Long)
                    TobaccoTypeID = CType(.GetFieldValue(objDataSet, "TobaccoType_ID", True), Long)
                    TobaccoCount = CType(.GetFieldValue(objDataSet, "TobaccoCount"), Long)
                    LastContact = CType(.GetFieldValue(objDataSet, "LastContact"), DateTime)
                    NextContact = CType(.GetFieldValue(objDataSet, "NextContact"), DateTime)
                    ReviewDate = CType(.GetFieldValue(objDataSet, "ReviewDate"), DateTime)
                    ReasonContact = CType(.GetFieldValue(objDataSet, "ReasonContact"), String)
                    ReasonReview = CType(.GetFieldValue(objDataSet, "ReasonReview"), String)
                    GenderID = CType(.GetFieldValue(objDataSet, "Gender_ID", True), Long)
                    NationalityID = CType(.GetFieldValue(objDataSet, "Nationality_ID", True), Long)
                    ReligionID = CType(.GetFieldValue(objDataSet, "Religion_ID", True), Long)
                    LeadSourceID = CType(.GetFieldValue(objDataSet, "LeadSource_ID", True), Long)
                    RaceID = CType(.GetFieldValue(objDataSet, "Race_ID", True), Long)
                    TelephoneBanking = CType(.GetFieldValue(objDataSet, "TelephoneBanking"), Boolean)
                    InternetBanking = CType(.GetFieldValue(objDataSet, "InternetBanking"), Boolean)
                    OffShoreBanking = CType(.GetFieldValue(objDataSet, "OffShoreBanking"), Boolean)
                    Rem_CLID = CType(.GetFieldValue(objDataSet, "Rem_CLID"), String)
                    SmokerDateStopped = CType(.GetFieldValue(objDataSet, "SmokerDateStopped"), DateTime)

                    ' Assigning through the setter stores the raw value; the clamp to zero applies
                    ' only when CoYrs is read.
                    CoYrs = CType(.GetFieldValue(objDataSet, "CoYrs", True), Long)
                    Department = CType(.GetFieldValue(objDataSet, "Department"), String)
                    Division = CType(.GetFieldValue(objDataSet, "Division"), String)
                    Training = CType(.GetFieldValue(objDataSet, "Training"), String)
                    ' Converted with ToString rather than CType, so the column's value reaches the
                    ' string property as its text form.
                    PosID = .GetFieldValue(objDataSet, "Pos_ID", True).ToString
                    Grade = CType(.GetFieldValue(objDataSet, "Grade"), String)
                    SalaryRev = CType(.GetFieldValue(objDataSet, "SalaryRev"), DateTime)
                    TaxNo = CType(.GetFieldValue(objDataSet, "TaxNo"), String)
                    TaxOffice = CType(.GetFieldValue(objDataSet, "TaxOffice"), String)

                    Occupation = CType(.GetFieldValue(objDataSet, "Occupation", True), String)
                    EducationID = CType(.GetFieldValue(objDataSet, "Education_ID", True), Long)

                    IsStateEmployee = CType(.GetFieldValue(objDataSet, "fStateEmployee"), Boolean)
                    WorkGroupNo = CType(.GetFieldValue(objDataSet, "WorkGroupNo"), String)
                    WorkSiteName = CType(.GetFieldValue(objDataSet, "WorkSiteName"), String)
                    Suburb = CType(.GetFieldValue(objDataSet, "Suburb"), String)
                    NicheDescription = CType(.GetFieldValue(objDataSet, "NicheDescription"), String)
                    MarketSegment = CType(.GetFieldValue(objDataSet, "MarketSegment_ID", True), Integer)

                    IsMarried = CType(.GetFieldValue(objDataSet, "Married"), Boolean)
                    MaritalType = CType(.GetFieldValue(objDataSet, "Marital_ID", True), Long)
                    WeddingDate = CType(.GetFieldValue(objDataSet, "WeddingDate"), DateTime)
                    IsSeparated = CType(.GetFieldValue(objDataSet, "Separated"), Boolean)
                    Avocation1 = CType(.GetFieldValue(objDataSet, "Avocation1", True), String)
                    Avocation2 = CType(.GetFieldValue(objDataSet, "Avocation2", True), String)
                    Avocation3 = CType(.GetFieldValue(objDataSet, "Avocation3", True), String)
                    Avocation4 = CType(.GetFieldValue(objDataSet, "Avocation4", True), String)
                    ' LastUpdateDate has no setter, so the field is assigned directly and loading
                    ' it does not mark the record dirty.
                    m_dtmLastUpdateDate = CType(.GetFieldValue(objDataSet, "LastUpdateDate"), DateTime)
                    IsPrimaryRecord = CType(.GetFieldValue(objDataSet, "PrimaryRecord"), Boolean)
                    ' Reads the column by the spelling used in GetIndividual's select list,
                    ' VerifedHomeAffairsIDError.
                    VerifiedHomeAffairsIDError = CType(.GetFieldValue(objDataSet, "VerifedHomeAffairsIDError"), DateTime)

                    ' Switching to Edit makes the next Update call UpdateIndividual instead of
                    ' CreateIndividual.
                    Me.ClassMode = ClassMode.Edit ''Updated the mode
                    blnRet = True

                End With
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            Finally

            End Try

            Return (blnRet)

        End Function

        ''' <summary>
        ''' Reloads the individual with the given CLID within GroupCLID. It returns True only when a
        ''' row is found and copied, and only then clears the four dirty flags. When nothing
        ''' matches, it returns False and leaves the old property values in place, although the CLID
        ''' has already been replaced.
        ''' </summary>
        Public Overrides Function Refresh(ByVal GroupCLID As String, ByVal CLID As String) As Boolean
            '//Retrieve the client record
            Dim objDataSet As DataSet = Nothing
            Dim blnRet As Boolean = Nothing

            Try
                ' The CLID is stored before the query because GetIndividual is passed Me.CLID, and
                ' it stays set even if no record is found.
                Me.m_strCLID = CLID
                objDataSet = GetIndividual(GroupCLID, Me.CLID)
                If SQLFunctions.HasData(objDataSet) Then
                    If SetPropertyValues(objDataSet) Then
                        blnRet = True
                        ' The flags must be cleared after SetPropertyValues, because its setter
                        ' calls raise every one of them. Clearing them earlier would leave a
                        ' freshly loaded object looking fully modified.
                        Me.IsDirty = False
                        m_blnMaritalStatusDirty = False
                        m_blnEmploymentDirty = False
                        m_blnPartTimeActivitiesDirty = False
                    End If
                End If

            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
            Return (blnRet)

        End Function

        ''' <summary>
        ''' Saves pending changes in a fixed order: first the main record (insert or update by
        ''' ClassMode), then the marital, employment and activity groups whose flags are set, and
        ''' finally UpdateCollections. Each later step runs only while the earlier ones have
        ''' succeeded.
        ''' </summary>
        Public Overrides Function Update() As Boolean
            '// Insert/Update Value
            Dim blnRet As Boolean = Nothing
            Dim blnSuccess As Boolean = Nothing

            Try
                ' With IsDirty False, the main save is skipped and blnRet is set True, so group
                ' changes alone can still be saved.
                If Me.IsDirty Then
                    Select Case Me.ClassMode
                        Case Data.ClassMode.Insert
                            ' m_strCLID is passed ByRef and receives the CLID created by the
                            ' insert. The group saves below use that value, which is why they must
                            ' follow this call. GroupID is sent as UserGroupCLID, so a blank
                            ' GroupID falls back to the login's parent CLID.
                            If CreateIndividual(Me.m_strCLID, Me.Surname, Me.m_intRecordTypeID, Me.GroupID, Me.Initials, Me.First1, Me.KnownAs, CInt(Me.TitleID), CInt(Me.GenderID), CInt(Me.LanguageID), _
                                                     CInt(Me.PrefferedMailID), Me.DateOfBirth, CShort(Me.RetirementAge), CInt(Me.ClientType), Me.IsPrimaryRecord, Me.First2, _
                                                     Me.First3, Me.MaidenName, Me.ReferenceNumber, Me.ClientCode, Me.IsCommRecipient, Me.ClientCurrency, _
                                                     Me.IDDocumentNumber, Me.ReportName, Me.Salutation, CInt(Me.SmokerTypeID), Me.SmokerDateStopped, CInt(Me.TobaccoTypeID), _
                                                     CInt(Me.TobaccoCount), Me.LastContact, Me.NextContact, Me.ReviewDate, Me.ReasonContact, Me.ReasonReview, _
                                                     Me.LastUpdateDate, CInt(Me.NationalityID), CInt(Me.ReligionID), CInt(Me.LeadSourceID), CInt(Me.RaceID), Me.TelephoneBanking, Me.InternetBanking, Me.OffShoreBanking, Rem_CLID, Me.VerifiedHomeAffairsIDError) Then
                                blnRet = True
                                Me.IsDirty = False
                                ' After a successful insert the object moves to Edit mode, so a
                                ' second Update call changes the new row instead of inserting
                                ' another.
                                Me.ClassMode = ClassMode.Edit
                            End If
                        ' Edit mode sends Me.CLID and Me.RecordTypeID to UpdateIndividual. Any
                        ' CInt or CShort narrowing above can throw OverflowException before the
                        ' call is made.
                        Case Data.ClassMode.Edit
                            If UpdateIndividual(Me.CLID, Me.Surname, Me.Initials, Me.First1, Me.KnownAs, CInt(Me.TitleID), CInt(Me.GenderID), CInt(Me.LanguageID), _
                                                     CInt(Me.PrefferedMailID), Me.DateOfBirth, CShort(Me.RetirementAge), CInt(Me.ClientType), Me.IsPrimaryRecord, Me.First2, _
                                                     Me.First3, Me.MaidenName, Me.ReferenceNumber, Me.ClientCode, Me.IsCommRecipient, Me.ClientCurrency, _
                                                     Me.IDDocumentNumber, Me.ReportName, Me.Salutation, CInt(Me.SmokerTypeID), Me.SmokerDateStopped, CInt(Me.TobaccoTypeID), _
                                                     CInt(Me.TobaccoCount), Me.LastContact, Me.NextContact, Me.ReviewDate, Me.ReasonContact, Me.ReasonReview, _
                                                     Me.LastUpdateDate, CInt(Me.NationalityID), CInt(Me.ReligionID), CInt(Me.LeadSourceID), CInt(Me.RaceID), Me.TelephoneBanking, Me.InternetBanking, Me.OffShoreBanking, Rem_CLID, Me.RecordTypeID, Me.VerifiedHomeAffairsIDError) Then
                                Me.IsDirty = False
                                blnRet = True
                            End If

                    End Select
                Else
                    ' Nothing to save for the main record; treating this as success lets the group
                    ' saves and collections still run.
                    blnRet = True
                End If

                ' A group save runs only while blnRet is True. Its flag is cleared after the call
                ' whatever the result, while flags of groups skipped after a failure stay set.
                If m_blnMaritalStatusDirty And blnRet = True Then
                    ' In Insert mode this uses the CLID that CreateIndividual just wrote into
                    ' m_strCLID.
                    blnRet = Me.UpdateIndividualMaritalStatus(Me.m_strCLID, Me.IsMarried, CInt(Me.MaritalType), Me.WeddingDate, Me.IsSeparated)
                    m_blnMaritalStatusDirty = False
                End If

                If m_blnEmploymentDirty And blnRet = True Then
                    ' CoYrs is read through its getter, so a negative stored value is sent as 0.
                    blnRet = Me.UpdateIndividualEmploymentDetails(Me.m_strCLID, Me.CoYrs, Me.Division, Me.Department, Me.PosID, Me.Training, Me.Grade, Me.SalaryRev, Me.TaxNo, Me.TaxOffice, Me.Occupation, CInt(Me.EducationID), Me.IsStateEmployee, Me.WorkGroupNo, Me.WorkSiteName, Me.Suburb, Me.NicheDescription, Me.MarketSegment)
                    m_blnEmploymentDirty = False
                End If

                If m_blnPartTimeActivitiesDirty And blnRet = True Then
                    ' This is the last group save; a False here also skips UpdateCollections.
                    blnRet = Me.UpdateIndividualPartTimeActivities(Me.m_strCLID, Me.Avocation1, Me.Avocation2, Me.Avocation3, Me.Avocation4)
                    m_blnPartTimeActivitiesDirty = False
                End If

                ' UpdateCollections runs last and only when every earlier step succeeded, and its
                ' result becomes the method's return value.
                If blnRet Then
                    blnRet = Me.UpdateCollections
                End If

                blnSuccess = blnRet
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try

            Return blnSuccess
        End Function

        ''' <summary>
        ''' Token-based construction. GetIndividual requires a non-empty Token, and without
        ''' UseTransactions the Token is handed to each data helper call.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

        ''' <summary>
        ''' Construction from a shared DataTransaction, which the base class receives. The data
        ''' methods choose their Token-less helper overloads when UseTransactions is set.
        ''' </summary>
        Public Sub New(ByVal Transaction As Data.DataTransaction)
            MyBase.New(Transaction)
        End Sub

    End Class


#End Region

End Namespace
