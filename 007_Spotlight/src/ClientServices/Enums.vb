Namespace ClientServices
    ''' <summary>
    ''' Types nested in a VB module are promoted to the enclosing namespace, so callers can write
    ''' ClientServices.BudgetType without naming Enums, and the Enums module in EventModel does not
    ''' clash with this one.
    ''' </summary>
    Public Module Enums

        ''' <summary>
        ''' Serializable lets these values travel inside serialized objects, and the explicit
        ''' numbers keep Income at 1 whatever order the members are listed in.
        ''' </summary>
        <Serializable()> _
        Public Enum BudgetType As Integer
            Expense = 0
            Income = 1
        End Enum

        ''' <summary>
        ''' Each member has an explicit number, running from 0 to 55 with no gaps, so a new lookup
        ''' takes 56; renumbering an existing member changes the integer it converts to.
        ''' </summary>
        <Serializable()> _
        Public Enum LookUpType As Integer
            MaritalStatus = 0
            ClientType = 1
            RecordType = 2
            Pos = 3
            UserDefCat = 4
            AddressType = 5
            BankAccountTypes = 6
            BenefitType = 7
            Language = 8
            SexType = 9
            Nationality = 10
            SmokerType = 11
            Title = 12
            LeadSource = 13
            Co = 14
            Personality = 15
            Budget = 16  'Codes collection in CO lookups  correspond to this 
            Commission = 17
            PolicyStatus = 18
            Bank = 19
            ContribFreq = 20
            Institution = 21
            Religion = 22
            Race = 23
            doctype = 24  'subset of CO, for document table in BLX
            NotesType = 25  'subset of CO ' For Bam this is Document
            PhoneType = 26
            AssetTransactionType = 27
            PreferredMail = 28
            TobaccoType = 29
            ActivityType = 30
            AccountStatus = 31 'subset of CO ',
            TermType = 32     'subset of CO
            CardType = 33 'subset of CO
            Occupation = 34
            Instrument = 35
            CurrencyType = 36 'subset of FC and others.
            AssetType = 37 'subset of CO ' This is not Investment taype 
            MajorSector = 38
            Sector = 39
            Country = 40
            PaymentType = 41 'Indicative lookups
            CoverType = 42 'Indicative lookups
            AnnuitySource = 43
            LeadType = 44
            LeadStatus = 45
            LeadBusinessUnit = 46
            LeadnewBusinessUnit = 47
            LeadNewBusinessType = 48
            LeadPolicyType = 49
            RiskPreference = 50
            Education = 51
            Avocation = 52
            RelationshipType = 53
            LogEventType = 54
            FeeYear = 55
        End Enum

        ''' <summary>
        ''' With no As clause the underlying type is Integer; values fall in bands: 1 to 5, report
        ''' headers from 100, sub-headers from 110, section notes from 201, and 998.
        ''' </summary>
        <Serializable()> _
        Public Enum NoteType
            Document = 1
            ReportNote = 2
            Executable = 3
            Letter = 4
            ActivityDocument = 5
            ''' <summary>
            ''' Each language's sub-header is its header plus 10: EnglishReportHeader 100 pairs with
            ''' EnglishReportSubHeader 110, and GermanReportHeader 102 with GermanReportSubHeader
            ''' 112.
            ''' </summary>
            EnglishReportHeader = 100
            AfrikaansReportHeader = 101
            GermanReportHeader = 102
            EnglishReportSubHeader = 110
            AfrikaansReportSubHeader = 111
            GermanReportSubHeader = 112
            General = 201
            ClientDetailsNote = 202
            AddressesNote = 203
            AddressNote = 204
            ContactNumbersNote = 205
            DependentsNote = 206
            BanksNote = 207
            ContactsNote = 208
            WillsNote = 209
            MaritalStatusNote = 210
            UserDefinedFieldsNote = 211
            FinanacialObjectivesNote = 212
            ''' <summary>
            ''' The 200 band skips 213, 214, 223, 228, 233, 236, 237 and 240; reusing a number
            ''' already listed would give two names one value.
            ''' </summary>
            OfficeContactNote = 215
            PrioritiesNote = 216
            PrintPreviewNote = 217
            AssumptionsNote = 218
            ClientEmploymentNote = 219
            RemunerationNote = 220
            DeathNote = 221
            DisabilityNote = 222
            DreadDiseaseNote = 224
            SummaryAnalysisNote = 225
            FinanacialSummaryNote = 226
            SpecialObjectivesNote = 227
            LiabilitiesNote = 229
            IncomesNote = 230
            ''' <summary>
            ''' This is a separate value from FinanacialObjectivesNote (212); the two are not
            ''' interchangeable.
            ''' </summary>
            FinancialObjectivesNote = 231
            AssetsNote = 232
            AssetMixNote = 234
            EmployeesNote = 235
            EducationPlannerNote = 238
            StrategicLifetimeModelPoliciesNote = 239
            AssetLinkNote = 241
            CompanyDetailsNote = 242
            WealthManagerCustomReport = 998
        End Enum

        ''' <summary>
        ''' Sizes of the varchar columns, for the parameters that fill them.
        ''' </summary>
        Public Enum dbVarcharLengths As Integer
            ''' <summary>
            ''' Each value equals the column width, so CInt(dbVarcharLengths.CHARACTERFIELD255)
            ''' yields 255 directly as a parameter size.
            ''' </summary>
            CHARACTERFIELD50 = 50
            CHARACTERFIELD255 = 255
        End Enum
    End Module


End Namespace
