' Holds one lead-detail record keyed by an activity ID and moves it between the object's fields
' and a SQL database through stored procedures, using the parameter, token and data-access helpers
' inherited from DataServices. Refresh loads a row through GetLeadDetail and copies its columns
' into the properties with SetPropertyValues. Every property setter marks the object dirty, and
' Update then writes all current values back through UpdateLeadDetail. CreateLeadDetail,
' DeleteLeadDetail and GetLeadCompleted work only from their arguments. Each database method
' refills the one shared base-class parameter array before it runs, so one instance must not run
' two of these calls at the same time.
Option Explicit On 

Imports System.Web
Imports Spotlight.Data

Namespace ClientServices.Client
    ''' <summary>
    ''' The serializable object carries the lead's column values in private fields. Its dirty flag
    ''' is inherited from DataServices, along with the connection token, provider type, parameter
    ''' array and SQLFunctions helper that every data method here relies on.
    ''' </summary>
    <Serializable()> Public Class Lead
        Inherits DataServices

#Region " Class Lead "

#Region " Class Data "

        ''' <summary>
        ''' This is the record key, sent as the activity parameter of each procedure. Within this
        ''' class only Refresh assigns it, and the ActivityID property exposes it read-only.
        ''' </summary>
        Private m_strActivityID As String
        ''' <summary>
        ''' This is held as a Long, but CreateLeadDetail and UpdateLeadDetail declare it as
        ''' SqlDbType.Int, so only values from -2,147,483,648 to 2,147,483,647 fit the column.
        ''' </summary>
        Private m_lngLeadNr As Long
        Private m_strBusUntCD As String
        Private m_strLeadTypCD As String
        ''' <summary>
        ''' The source code is numeric and, like the lead number, is sent as a 4-byte SqlDbType.Int.
        ''' </summary>
        Private m_lngSrcCD As Long
        Private m_strPolTypCD As String
        Private m_strCollatSecurFlg As String
        Private m_dblClmAmt As Double
        ''' <summary>
        ''' The date fields are sent as SqlDbType.SmallDateTime, which covers only 1900-01-01 to
        ''' 2079-06-06. An unset Date is DateTime.MinValue (0001-01-01), which lies outside that
        ''' range.
        ''' </summary>
        Private m_dtmDthDt As Date
        Private m_dtmSubmitDt As Date
        ''' <summary>
        ''' The benefit amount and type-code fields form numbered pairs. The fifth pair is declared
        ''' further down and is read from differently named columns in SetPropertyValues.
        ''' </summary>
        Private m_dblBenAmt4 As Double
        Private m_strBenTypCD4 As String
        Private m_dblBenAmt3 As Double
        Private m_strBenTypCD3 As String
        Private m_dblBenAmt2 As Double
        Private m_strBenTypCD2 As String
        Private m_dblBenAmt1 As Double
        Private m_strBenTypCD1 As String
        Private m_dtmDceasBirthDt As Date
        Private m_strDceasNM As String
        Private m_strDceasPtyNR As String
        Private m_strLettCD As String
        Private m_strContFlg As String
        Private m_dtmMatrtyDt As Date
        Private m_strPolNR As String
        Private m_strCampaignNM As String
        Private m_strRgnCD As String
        Private m_strOrphanFlg As String
        Private m_dblMthTaxFrAmt As Double
        Private m_dblAnnlTaxFrAmt As Double
        Private m_strEvtTypCd As String
        ''' <summary>
        ''' SetPropertyValues writes this value and the applicable date straight into their fields
        ''' rather than through the property setters.
        ''' </summary>
        Private m_strCVI As String
        ''' <summary>
        ''' This field is passed to UpdateLeadDetail directly by Update, because its public property
        ''' can only be accessed with an argument.
        ''' </summary>
        Private m_dtmApplicableDate As Date
        Private m_dblBenAmt5 As Double
        Private m_strBenTypCD5 As String
        ''' <summary>
        ''' The intermediary name and number are sent as VarChar(255) and VarChar(8).
        ''' SetPropertyValues converts both with ToString before assigning them.
        ''' </summary>
        Private m_strUsual_Intermediary_DisplayName As String
        Private m_strUsual_Intermediary_Number As String

        ''' <summary>
        ''' Like every setter in this class, this one sets the inherited IsDirty flag even when the
        ''' new value equals the old one. Update relies on that flag to decide whether to write.
        ''' </summary>
        Property Usual_Intermediary_DisplayName() As String
            Get
                Return m_strUsual_Intermediary_DisplayName
            End Get
            Set(ByVal Value As String)
                m_strUsual_Intermediary_DisplayName = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Property Usual_Intermediary_Number() As String
            Get
                Return m_strUsual_Intermediary_Number
            End Get
            Set(ByVal Value As String)
                m_strUsual_Intermediary_Number = Value
                MyBase.IsDirty = True
            End Set
        End Property


#End Region

#Region " Properties "

        Property BenAmt5() As Double
            Get
                Return m_dblBenAmt5
            End Get
            Set(ByVal Value As Double)
                m_dblBenAmt5 = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Property BenTypCD5() As String
            Get
                Return m_strBenTypCD5
            End Get
            Set(ByVal Value As String)
                m_strBenTypCD5 = Value
                MyBase.IsDirty = True
            End Set
        End Property

        ''' <summary>
        ''' This property is typed Object and needs a Date argument whenever it is read or written,
        ''' but both accessors work only on the Date field.
        ''' </summary>
        Property ApplicableDate(ByVal vData As Date) As Object
            Get
                Return m_dtmApplicableDate
            End Get
            Set(ByVal Value As Object)
                ' The Object value is converted implicitly to Date here, so a value that cannot be
                ' converted raises InvalidCastException.
                m_dtmApplicableDate = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Property CVI() As String
            Get
                Return m_strCVI
            End Get
            Set(ByVal Value As String)
                m_strCVI = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Property EvtTypCd() As String
            Get
                Return m_strEvtTypCd
            End Get
            Set(ByVal Value As String)
                m_strEvtTypCd = Value
                MyBase.IsDirty = True
            End Set
        End Property

        Property AnnlTaxFrAmt() As Double
            Get
                Return m_dblAnnlTaxFrAmt
            End Get
            Set(ByVal Value As Double)
                m_dblAnnlTaxFrAmt = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property MthTaxFrAmt() As Double
            Get
                Return m_dblMthTaxFrAmt
            End Get
            Set(ByVal Value As Double)
                m_dblMthTaxFrAmt = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property OrphanFlg() As String
            Get
                Return m_strOrphanFlg
            End Get
            Set(ByVal Value As String)
                m_strOrphanFlg = Value
                MyBase.IsDirty = True
            End Set
        End Property
        ''' <summary>
        ''' This property has no setter. Call Refresh to point the object at a record before Update,
        ''' or Update sends Nothing as the activity ID.
        ''' </summary>
        ReadOnly Property ActivityID() As String
            Get
                Return m_strActivityID
            End Get
        End Property
        ''' <summary>
        ''' Changing this marks the object dirty. The value must stay within Int32 range to match
        ''' the 4-byte parameter that UpdateLeadDetail builds.
        ''' </summary>
        Property LeadNR() As Long
            Get
                Return m_lngLeadNr
            End Get
            Set(ByVal Value As Long)
                m_lngLeadNr = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BusUntCD() As String
            Get
                Return m_strBusUntCD
            End Get
            Set(ByVal Value As String)
                m_strBusUntCD = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property LeadTypCD() As String
            Get
                Return m_strLeadTypCD
            End Get
            Set(ByVal Value As String)
                m_strLeadTypCD = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property SrcCD() As Long
            Get
                Return m_lngSrcCD
            End Get
            Set(ByVal Value As Long)
                m_lngSrcCD = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property PolTypCD() As String
            Get
                Return m_strPolTypCD
            End Get
            Set(ByVal Value As String)
                m_strPolTypCD = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property CollatSecurFlg() As String
            Get
                Return m_strCollatSecurFlg
            End Get
            Set(ByVal Value As String)
                m_strCollatSecurFlg = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property ClmAmt() As Double
            Get
                Return m_dblClmAmt
            End Get
            Set(ByVal Value As Double)
                m_dblClmAmt = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property DthDt() As Date
            Get
                Return m_dtmDthDt
            End Get
            Set(ByVal Value As Date)
                m_dtmDthDt = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property SubmitDt() As Date
            Get
                Return m_dtmSubmitDt
            End Get
            Set(ByVal Value As Date)
                m_dtmSubmitDt = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenAmt4() As Double
            Get
                Return m_dblBenAmt4
            End Get
            Set(ByVal Value As Double)
                m_dblBenAmt4 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenAmt3() As Double
            Get
                Return m_dblBenAmt3
            End Get
            Set(ByVal Value As Double)
                m_dblBenAmt3 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenAmt2() As Double
            Get
                Return m_dblBenAmt2
            End Get
            Set(ByVal Value As Double)
                m_dblBenAmt2 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenAmt1() As Double
            Get
                Return m_dblBenAmt1
            End Get
            Set(ByVal Value As Double)
                m_dblBenAmt1 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenTypCD1() As String
            Get
                Return m_strBenTypCD1
            End Get
            Set(ByVal Value As String)
                m_strBenTypCD1 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenTypCD2() As String
            Get
                Return m_strBenTypCD2
            End Get
            Set(ByVal Value As String)
                m_strBenTypCD2 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenTypCD3() As String
            Get
                Return m_strBenTypCD3
            End Get
            Set(ByVal Value As String)
                m_strBenTypCD3 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property BenTypCD4() As String
            Get
                Return m_strBenTypCD4
            End Get
            Set(ByVal Value As String)
                m_strBenTypCD4 = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property DceasBirthDt() As Date
            Get
                Return m_dtmDceasBirthDt
            End Get
            Set(ByVal Value As Date)
                m_dtmDceasBirthDt = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property DceasNM() As String
            Get
                Return m_strDceasNM
            End Get
            Set(ByVal Value As String)
                m_strDceasNM = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property DceasPtyNr() As String
            Get
                Return m_strDceasPtyNR
            End Get
            Set(ByVal Value As String)
                m_strDceasPtyNR = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property LettCD() As String
            Get
                Return m_strLettCD
            End Get
            Set(ByVal Value As String)
                m_strLettCD = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property ContFlg() As String
            Get
                Return m_strContFlg
            End Get
            Set(ByVal Value As String)
                m_strContFlg = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property MatrtyDt() As Date
            Get
                Return m_dtmMatrtyDt
            End Get
            Set(ByVal Value As Date)
                m_dtmMatrtyDt = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property PolNr() As String
            Get
                Return m_strPolNR
            End Get
            Set(ByVal Value As String)
                m_strPolNR = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property CampaignNM() As String
            Get
                Return m_strCampaignNM
            End Get
            Set(ByVal Value As String)
                m_strCampaignNM = Value
                MyBase.IsDirty = True
            End Set
        End Property
        Property RgnCD() As String
            Get
                Return m_strRgnCD
            End Get
            Set(ByVal Value As String)
                m_strRgnCD = Value
                MyBase.IsDirty = True
            End Set
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Inserts a new record through cs4_InsertLeadDetail using only the arguments. It does not
        ''' read or change this instance's fields, ActivityID or dirty flag. The optional arguments
        ''' default to zero, an empty string or Nothing, so callers pass only what they have. The
        ''' result is InsertData's return value.
        ''' </summary>
        Public Function CreateLeadDetail(ByVal ActivityID As String, ByVal BusUntCD As String, ByVal LeadTypCD As String, _
            ByVal SrcCD As Long, ByVal PolTypCD As String, Optional ByVal LeadNR As Long = 0, _
            Optional ByVal CollatSecurFlg As String = "", Optional ByVal ClmAmt As Double = 0, _
            Optional ByVal DthDt As Date = Nothing, Optional ByVal SubmitDt As Date = Nothing, _
            Optional ByVal BenAmt1 As Double = 0, Optional ByVal BenTypCD1 As String = "", _
            Optional ByVal BenAmt2 As Double = 0, Optional ByVal BenTypCD2 As String = "", _
            Optional ByVal BenAmt3 As Double = 0, Optional ByVal BenTypCD3 As String = "", _
            Optional ByVal BenAmt4 As Double = 0, Optional ByVal BenTypCD4 As String = "", _
            Optional ByVal DceasBirthDt As Date = Nothing, Optional ByVal DceasNM As String = "", _
            Optional ByVal DceasPtyNr As String = "", Optional ByVal LettCD As String = "", _
            Optional ByVal ContFlg As String = "", Optional ByVal MatrtyDt As Date = Nothing, _
            Optional ByVal PolNr As String = "", Optional ByVal CampaignNM As String = "", _
            Optional ByVal RgnCD As String = "", Optional ByVal OrphanFlg As String = "", _
            Optional ByVal MthTaxFrAmt As Double = 0, Optional ByVal AnnlTaxFrAmt As Double = 0, _
            Optional ByVal EvtTypCd As String = "", Optional ByVal Usual_Intermediary_DisplayName As String = "", _
            Optional ByVal Usual_Intermediary_Number As String = "", _
            Optional ByVal CVI As String = "", Optional ByVal ApplicableDate As Date = Nothing, _
            Optional ByVal BenAmt5 As Double = 0, Optional ByVal BenTypCD5 As String = "" _
        ) As Boolean

            ' This stays False unless InsertData reports success. Any exception leaves the method
            ' by the Catch instead of returning.
            Dim bOK As Boolean = False
            Try
                With MyBase.SQLFunctions
                    ' The duplicate check must run before the parameter array is sized. It calls
                    ' GetLeadDetail, which resets the shared array to one slot. The check and the
                    ' insert are separate procedure calls, not one atomic step.
                    If CheckLeadDetailExists(ActivityID) Then Throw New Exception("A lead detail record already exists for this Activity ID")

                    ' This sizes the shared array to 37 slots, indices 0 to 36. Adding a parameter
                    ' below means raising this count and keeping UpdateLeadDetail's list in the
                    ' same shape.
                    MyBase.InitializeIDbDataParamters(37)

                    ' Parameters are filled only for the SQL provider. No parameters are built for
                    ' any other provider type.
                    Select Case MyBase.ProviderType
                        Case ProviderType.SQL
                            ' The parameter names and sizes must match the stored procedure's own
                            ' declarations. The VarChar sizes here mirror the column widths, for
                            ' example 2 characters for the business unit code.
                            MyBase.IDBDataParameter(0) = .InitializeParameter("@ActivityID", SqlDbType.VarChar, 255, ActivityID)
                            MyBase.IDBDataParameter(1) = .InitializeParameter("@BusUntCD", SqlDbType.VarChar, 2, BusUntCD)
                            MyBase.IDBDataParameter(2) = .InitializeParameter("@LeadTypCD", SqlDbType.VarChar, 2, LeadTypCD)
                            ' The Long argument is sent as a 4-byte Int, so a value beyond Int32
                            ' range does not fit this parameter.
                            MyBase.IDBDataParameter(3) = .InitializeParameter("@SrcCD", SqlDbType.Int, 4, SrcCD)
                            MyBase.IDBDataParameter(4) = .InitializeParameter("@PolTypCD", SqlDbType.VarChar, 2, PolTypCD)
                            MyBase.IDBDataParameter(5) = .InitializeParameter("@LeadNR", SqlDbType.Int, 4, LeadNR)
                            MyBase.IDBDataParameter(6) = .InitializeParameter("@CollatSecurFlg", SqlDbType.VarChar, 1, CollatSecurFlg)
                            MyBase.IDBDataParameter(7) = .InitializeParameter("@ClmAmt", SqlDbType.Float, 8, ClmAmt)
                            ' A date argument left at its default of Nothing is DateTime.MinValue,
                            ' which is below SmallDateTime's 1900-01-01 lower bound. What reaches
                            ' the procedure then depends on InitializeParameter.
                            MyBase.IDBDataParameter(8) = .InitializeParameter("@DthDt", SqlDbType.SmallDateTime, 4, DthDt)
                            MyBase.IDBDataParameter(9) = .InitializeParameter("@SubmitDt", SqlDbType.SmallDateTime, 4, SubmitDt)
                            MyBase.IDBDataParameter(10) = .InitializeParameter("@BenAmt1", SqlDbType.Float, 8, BenAmt1)
                            MyBase.IDBDataParameter(11) = .InitializeParameter("@BenTypCD1", SqlDbType.VarChar, 5, BenTypCD1)
                            MyBase.IDBDataParameter(12) = .InitializeParameter("@BenAmt2", SqlDbType.Float, 8, BenAmt2)
                            MyBase.IDBDataParameter(13) = .InitializeParameter("@BenTypCD2", SqlDbType.VarChar, 5, BenTypCD2)
                            MyBase.IDBDataParameter(14) = .InitializeParameter("@BenAmt3", SqlDbType.Float, 8, BenAmt3)
                            MyBase.IDBDataParameter(15) = .InitializeParameter("@BenTypCD3", SqlDbType.VarChar, 5, BenTypCD3)
                            MyBase.IDBDataParameter(16) = .InitializeParameter("@BenAmt4", SqlDbType.Float, 8, BenAmt4)
                            MyBase.IDBDataParameter(17) = .InitializeParameter("@BenTypCD4", SqlDbType.VarChar, 5, BenTypCD4)
                            MyBase.IDBDataParameter(18) = .InitializeParameter("@DceasBirthDt", SqlDbType.SmallDateTime, 4, DceasBirthDt)
                            MyBase.IDBDataParameter(19) = .InitializeParameter("@DceasNM", SqlDbType.VarChar, 25, DceasNM)
                            MyBase.IDBDataParameter(20) = .InitializeParameter("@DceasPtyNr", SqlDbType.VarChar, 8, DceasPtyNr)
                            MyBase.IDBDataParameter(21) = .InitializeParameter("@LettCD", SqlDbType.VarChar, 4, LettCD)
                            MyBase.IDBDataParameter(22) = .InitializeParameter("@ContFlg", SqlDbType.VarChar, 1, ContFlg)
                            MyBase.IDBDataParameter(23) = .InitializeParameter("@MatrtyDt", SqlDbType.SmallDateTime, 4, MatrtyDt)
                            MyBase.IDBDataParameter(24) = .InitializeParameter("@PolNr", SqlDbType.VarChar, 12, PolNr)
                            MyBase.IDBDataParameter(25) = .InitializeParameter("@CampaignNM", SqlDbType.VarChar, 50, CampaignNM)
                            MyBase.IDBDataParameter(26) = .InitializeParameter("@RgnCD", SqlDbType.VarChar, 10, RgnCD)
                            MyBase.IDBDataParameter(27) = .InitializeParameter("@OrphanFlg", SqlDbType.VarChar, 1, OrphanFlg)
                            MyBase.IDBDataParameter(28) = .InitializeParameter("@MthTaxFrAmt", SqlDbType.Float, 8, MthTaxFrAmt)
                            MyBase.IDBDataParameter(29) = .InitializeParameter("@AnnlTaxFrAmt", SqlDbType.Float, 8, AnnlTaxFrAmt)
                            MyBase.IDBDataParameter(30) = .InitializeParameter("@EvtTypCd", SqlDbType.VarChar, 15, EvtTypCd)
                            MyBase.IDBDataParameter(31) = .InitializeParameter("@Usual_Intermediary_DisplayName", SqlDbType.VarChar, 255, Usual_Intermediary_DisplayName)
                            MyBase.IDBDataParameter(32) = .InitializeParameter("@Usual_Intermediary_Number", SqlDbType.VarChar, 8, Usual_Intermediary_Number)

                            ' The procedure names these two parameters @CVI_Val and @App_Date,
                            ' which differ from the property names CVI and ApplicableDate.
                            MyBase.IDBDataParameter(33) = .InitializeParameter("@CVI_Val", SqlDbType.VarChar, 50, CVI)
                            MyBase.IDBDataParameter(34) = .InitializeParameter("@App_Date", SqlDbType.SmallDateTime, 4, ApplicableDate)
                            MyBase.IDBDataParameter(35) = .InitializeParameter("@BenAmt5", SqlDbType.Float, 8, BenAmt5)
                            MyBase.IDBDataParameter(36) = .InitializeParameter("@BenTypCD5", SqlDbType.VarChar, 5, BenTypCD5)

                    End Select

                    Dim dsResult As DataSet
                    ' InsertData runs the stored procedure with the connection token and the
                    ' filled array. Its Boolean result becomes this method's return value.
                    bOK = MyBase.InsertData(MyBase.Token, CommandType.StoredProcedure, "cs4_InsertLeadDetail", MyBase.IDBDataParameter, dsResult)
                End With
            Catch ex As System.Exception
                ' Every method in this class rewraps failures this way. The caller gets a plain
                ' Exception whose message is the full text of the original, including its type and
                ' stack trace, even for the duplicate-record error above.
                Throw New Exception(ex.ToString)
            End Try
            Return bOK
        End Function
        ''' <summary>
        ''' Overwrites an existing record through cs4_UpdateLeadDetail with the same 37 parameters,
        ''' in the same order and sizes as CreateLeadDetail. It makes no existence check. Update
        ''' calls it with every current property value, so omitted optional arguments are never used
        ''' on that path.
        ''' </summary>
        Public Function UpdateLeadDetail(ByVal ActivityID As String, ByVal BusUntCD As String, ByVal LeadTypCD As String, _
            ByVal SrcCD As Long, ByVal PolTypCD As String, Optional ByVal LeadNR As Long = 0, _
             Optional ByVal CollatSecurFlg As String = "", Optional ByVal ClmAmt As Double = 0, _
            Optional ByVal DthDt As Date = Nothing, Optional ByVal SubmitDt As Date = Nothing, _
            Optional ByVal BenAmt1 As Double = 0, Optional ByVal BenTypCD1 As String = "", _
            Optional ByVal BenAmt2 As Double = 0, Optional ByVal BenTypCD2 As String = "", _
            Optional ByVal BenAmt3 As Double = 0, Optional ByVal BenTypCD3 As String = "", _
            Optional ByVal BenAmt4 As Double = 0, Optional ByVal BenTypCD4 As String = "", _
            Optional ByVal DceasBirthDt As Date = Nothing, Optional ByVal DceasNM As String = "", _
            Optional ByVal DceasPtyNr As String = "", Optional ByVal LettCD As String = "", _
            Optional ByVal ContFlg As String = "", Optional ByVal MatrtyDt As Date = Nothing, _
            Optional ByVal PolNr As String = "", Optional ByVal CampaignNM As String = "", _
            Optional ByVal RgnCD As String = "", Optional ByVal OrphanFlg As String = "", _
            Optional ByVal MthTaxFrAmt As Double = 0, Optional ByVal AnnlTaxFrAmt As Double = 0, _
            Optional ByVal EvtTypCd As String = "", Optional ByVal Usual_Intermediary_DisplayName As String = "", _
            Optional ByVal Usual_Intermediary_Number As String = "", _
           Optional ByVal CVI As String = "", Optional ByVal ApplicableDate As Date = Nothing, _
            Optional ByVal BenAmt5 As Double = 0, Optional ByVal BenTypCD5 As String = "") _
        As Boolean
            Dim bOK As Boolean = False
            Try
                With MyBase.SQLFunctions
                    ' No lookup runs first, so the array can be sized straight away. It must hold
                    ' 37 entries to match indices 0 to 36 below.
                    MyBase.InitializeIDbDataParamters(37)

                    Select Case MyBase.ProviderType
                        Case ProviderType.SQL
                            ' This list mirrors CreateLeadDetail line for line. A change to one
                            ' list must be made to the other, or the two procedures will receive
                            ' different shapes.
                            MyBase.IDBDataParameter(0) = .InitializeParameter("@ActivityID", SqlDbType.VarChar, 255, ActivityID)
                            MyBase.IDBDataParameter(1) = .InitializeParameter("@BusUntCD", SqlDbType.VarChar, 2, BusUntCD)
                            MyBase.IDBDataParameter(2) = .InitializeParameter("@LeadTypCD", SqlDbType.VarChar, 2, LeadTypCD)
                            MyBase.IDBDataParameter(3) = .InitializeParameter("@SrcCD", SqlDbType.Int, 4, SrcCD)
                            MyBase.IDBDataParameter(4) = .InitializeParameter("@PolTypCD", SqlDbType.VarChar, 2, PolTypCD)
                            MyBase.IDBDataParameter(5) = .InitializeParameter("@LeadNR", SqlDbType.Int, 4, LeadNR)
                            MyBase.IDBDataParameter(6) = .InitializeParameter("@CollatSecurFlg", SqlDbType.VarChar, 1, CollatSecurFlg)
                            MyBase.IDBDataParameter(7) = .InitializeParameter("@ClmAmt", SqlDbType.Float, 8, ClmAmt)
                            MyBase.IDBDataParameter(8) = .InitializeParameter("@DthDt", SqlDbType.SmallDateTime, 4, DthDt)
                            MyBase.IDBDataParameter(9) = .InitializeParameter("@SubmitDt", SqlDbType.SmallDateTime, 4, SubmitDt)
                            MyBase.IDBDataParameter(10) = .InitializeParameter("@BenAmt1", SqlDbType.Float, 8, BenAmt1)
                            MyBase.IDBDataParameter(11) = .InitializeParameter("@BenTypCD1", SqlDbType.VarChar, 5, BenTypCD1)
                            MyBase.IDBDataParameter(12) = .InitializeParameter("@BenAmt2", SqlDbType.Float, 8, BenAmt2)
                            MyBase.IDBDataParameter(13) = .InitializeParameter("@BenTypCD2", SqlDbType.VarChar, 5, BenTypCD2)
                            MyBase.IDBDataParameter(14) = .InitializeParameter("@BenAmt3", SqlDbType.Float, 8, BenAmt3)
                            MyBase.IDBDataParameter(15) = .InitializeParameter("@BenTypCD3", SqlDbType.VarChar, 5, BenTypCD3)
                            MyBase.IDBDataParameter(16) = .InitializeParameter("@BenAmt4", SqlDbType.Float, 8, BenAmt4)
                            MyBase.IDBDataParameter(17) = .InitializeParameter("@BenTypCD4", SqlDbType.VarChar, 5, BenTypCD4)
                            MyBase.IDBDataParameter(18) = .InitializeParameter("@DceasBirthDt", SqlDbType.SmallDateTime, 4, DceasBirthDt)
                            MyBase.IDBDataParameter(19) = .InitializeParameter("@DceasNM", SqlDbType.VarChar, 25, DceasNM)
                            MyBase.IDBDataParameter(20) = .InitializeParameter("@DceasPtyNr", SqlDbType.VarChar, 8, DceasPtyNr)
                            MyBase.IDBDataParameter(21) = .InitializeParameter("@LettCD", SqlDbType.VarChar, 4, LettCD)
                            MyBase.IDBDataParameter(22) = .InitializeParameter("@ContFlg", SqlDbType.VarChar, 1, ContFlg)
                            MyBase.IDBDataParameter(23) = .InitializeParameter("@MatrtyDt", SqlDbType.SmallDateTime, 4, MatrtyDt)
                            MyBase.IDBDataParameter(24) = .InitializeParameter("@PolNr", SqlDbType.VarChar, 12, PolNr)
                            MyBase.IDBDataParameter(25) = .InitializeParameter("@CampaignNM", SqlDbType.VarChar, 50, CampaignNM)
                            MyBase.IDBDataParameter(26) = .InitializeParameter("@RgnCD", SqlDbType.VarChar, 10, RgnCD)
                            MyBase.IDBDataParameter(27) = .InitializeParameter("@OrphanFlg", SqlDbType.VarChar, 1, OrphanFlg)
                            MyBase.IDBDataParameter(28) = .InitializeParameter("@MthTaxFrAmt", SqlDbType.Float, 8, MthTaxFrAmt)
                            MyBase.IDBDataParameter(29) = .InitializeParameter("@AnnlTaxFrAmt", SqlDbType.Float, 8, AnnlTaxFrAmt)
                            MyBase.IDBDataParameter(30) = .InitializeParameter("@EvtTypCd", SqlDbType.VarChar, 15, EvtTypCd)
                            MyBase.IDBDataParameter(31) = .InitializeParameter("@Usual_Intermediary_DisplayName", SqlDbType.VarChar, 255, Usual_Intermediary_DisplayName)
                            MyBase.IDBDataParameter(32) = .InitializeParameter("@Usual_Intermediary_Number", SqlDbType.VarChar, 8, Usual_Intermediary_Number)

                            MyBase.IDBDataParameter(33) = .InitializeParameter("@CVI_Val", SqlDbType.VarChar, 50, CVI)
                            MyBase.IDBDataParameter(34) = .InitializeParameter("@App_Date", SqlDbType.SmallDateTime, 4, ApplicableDate)
                            MyBase.IDBDataParameter(35) = .InitializeParameter("@BenAmt5", SqlDbType.Float, 8, BenAmt5)
                            MyBase.IDBDataParameter(36) = .InitializeParameter("@BenTypCD5", SqlDbType.VarChar, 5, BenTypCD5)

                    End Select

                    ' UpdateData takes no result DataSet. Its Boolean return is what Update uses
                    ' to decide whether to clear the dirty flag.
                    bOK = MyBase.UpdateData(MyBase.Token, CommandType.StoredProcedure, "cs4_UpdateLeadDetail", MyBase.IDBDataParameter)
                End With
            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            End Try
            Return bOK
        End Function
        ''' <summary>
        ''' Removes the record for the given activity ID by running cs4_DeleteLeadDetail through the
        ''' base UpdateData call. This object's fields are left as they were.
        ''' </summary>
        Public Function DeleteLeadDetail(ByVal ActivityID As String) As Boolean

            Dim bOK As Boolean = False
            Try
                With MyBase.SQLFunctions
                    MyBase.InitializeIDbDataParamters(1)

                    Select Case MyBase.ProviderType
                        Case ProviderType.SQL
                            ' The delete and read procedures take @Activity_ID with an underscore,
                            ' while insert, update and GetLeadCompleted use @ActivityID.
                            MyBase.IDBDataParameter(0) = .InitializeParameter("@Activity_ID", SqlDbType.VarChar, 255, ActivityID)
                    End Select
                End With

                ' This call sits outside the With block but still uses the one-slot array filled
                ' just above.
                bOK = MyBase.UpdateData(MyBase.Token, CommandType.StoredProcedure, "cs4_DeleteLeadDetail", MyBase.IDBDataParameter)
            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            End Try
            Return bOK
        End Function


        ''' <summary>
        ''' Returns the raw DataSet from cs4_GetLeadDetail, with the result table named LeadDetail.
        ''' CheckLeadDetailExists and Refresh both call it, so it also resets the shared parameter
        ''' array to one slot.
        ''' </summary>
        Public Function GetLeadDetail(ByVal ActivityID As String) As DataSet

            Dim dsData As DataSet = Nothing
            Try
                With MyBase.SQLFunctions
                    MyBase.InitializeIDbDataParamters(1)

                    Select Case MyBase.ProviderType
                        Case ProviderType.SQL
                            ' The parameter name must match the procedure's @Activity_ID.
                            MyBase.IDBDataParameter(0) = .InitializeParameter("@Activity_ID", SqlDbType.VarChar, 255, ActivityID)
                    End Select
                End With

                ' GetDataSet receives the table name LeadDetail as its last argument.
                ' SetPropertyValues later reads columns from the returned DataSet by name.
                dsData = MyBase.GetDataSet(MyBase.Token, CommandType.StoredProcedure, "cs4_GetLeadDetail", MyBase.IDBDataParameter, "LeadDetail")
            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            End Try
            Return dsData
        End Function

        ''' <summary>
        ''' Runs cs4_GetLeadCompleted for the activity ID and returns its DataSet under the table
        ''' name LeadCompleted. Nothing in this class reads the result, and it does not update the
        ''' object's fields.
        ''' </summary>
        Public Function GetLeadCompleted(ByVal ActivityID As String) As DataSet
            Dim dsData As DataSet = Nothing
            Try
                With MyBase.SQLFunctions
                    MyBase.InitializeIDbDataParamters(1)

                    Select Case MyBase.ProviderType
                        Case ProviderType.SQL
                            MyBase.IDBDataParameter(0) = .InitializeParameter("@ActivityID", SqlDbType.VarChar, 255, ActivityID)
                    End Select
                End With

                ' Like GetLeadDetail, this replaces the shared parameter array with a single
                ' entry.
                dsData = MyBase.GetDataSet(MyBase.Token, CommandType.StoredProcedure, "cs4_GetLeadCompleted", MyBase.IDBDataParameter, "LeadCompleted")
            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            End Try
            Return dsData
        End Function
        ''' <summary>
        ''' Reports whether a lead-detail row already exists for the ID by fetching it with
        ''' GetLeadDetail. CreateLeadDetail uses this to refuse a second insert.
        ''' </summary>
        Private Function CheckLeadDetailExists(ByVal Activity_ID As String) As Boolean
            Dim bOK As Boolean = False
            Dim objDataSet As DataSet
            Try
                objDataSet = GetLeadDetail(Activity_ID)
                ' The result is True only when HasData reports data for the DataSet at index 0. A
                ' Nothing or empty result counts as no record.
                bOK = SQLFunctions.HasData(objDataSet, 0)
            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            Finally
                objDataSet = Nothing
            End Try
            Return bOK
        End Function

     
        ''' <summary>
        ''' Copies the columns of a lead-detail DataSet into the properties. Most values pass
        ''' through the setters, so the object ends up dirty, and Refresh clears the flag
        ''' afterwards. The CVI and applicable-date values go straight into their fields. It returns
        ''' True only when every assignment succeeds; otherwise the conversion error is rewrapped
        ''' and thrown.
        ''' </summary>
        Private Function SetPropertyValues(ByVal objDataSet As DataSet) As Boolean
            Dim bOK As Boolean = False
            Try
                With MyBase.SQLFunctions
                    ' GetFieldValue's result is assigned to Long, Double, Date and String
                    ' properties without explicit conversion. The implicit conversion throws if a
                    ' column holds a value of the wrong kind.
                    Me.LeadNR = .GetFieldValue(objDataSet, "Lead_NR")
                    Me.BusUntCD = .GetFieldValue(objDataSet, "Bus_Unt_CD")
                    Me.LeadTypCD = .GetFieldValue(objDataSet, "Lead_Typ_CD")
                    Me.SrcCD = .GetFieldValue(objDataSet, "SRC_CD")
                    Me.PolTypCD = .GetFieldValue(objDataSet, "Pol_Typ_CD")
                    Me.CollatSecurFlg = .GetFieldValue(objDataSet, "Collat_Secur_Flg")
                    Me.ClmAmt = .GetFieldValue(objDataSet, "Clm_Amt")
                    Me.DthDt = .GetFieldValue(objDataSet, "Dth_Dt")
                    Me.SubmitDt = .GetFieldValue(objDataSet, "Submit_Dt")
                    ' The benefit columns are named with ordinal prefixes, such as 4th_Ben_Amt and
                    ' 1st_Ben_Typ_CD. The fifth pair uses FIFTH_BEN_TYP_CD and FIFTH_BEN_AMT
                    ' instead.
                    Me.BenAmt4 = .GetFieldValue(objDataSet, "4th_Ben_Amt")
                    Me.BenTypCD4 = .GetFieldValue(objDataSet, "4th_Ben_Typ_CD")
                    Me.BenAmt3 = .GetFieldValue(objDataSet, "3rd_Ben_Amt")
                    Me.BenTypCD3 = .GetFieldValue(objDataSet, "3rd_Ben_Typ_CD")
                    Me.BenAmt2 = .GetFieldValue(objDataSet, "2nd_Ben_Amt")
                    Me.BenTypCD2 = .GetFieldValue(objDataSet, "2nd_Ben_Typ_CD")
                    Me.BenAmt1 = .GetFieldValue(objDataSet, "1st_Ben_Amt")
                    Me.BenTypCD1 = .GetFieldValue(objDataSet, "1st_Ben_Typ_CD")
                    Me.DceasBirthDt = .GetFieldValue(objDataSet, "Dceas_Birth_Dt")
                    Me.DceasNM = .GetFieldValue(objDataSet, "Dceas_NM")
                    Me.DceasPtyNr = .GetFieldValue(objDataSet, "Dceas_Pty_Nr")
                    Me.LettCD = .GetFieldValue(objDataSet, "Lett_CD")
                    Me.ContFlg = .GetFieldValue(objDataSet, "Cont_Flg")
                    Me.MatrtyDt = .GetFieldValue(objDataSet, "Matrty_Dt")
                    Me.PolNr = .GetFieldValue(objDataSet, "Pol_Nr")
                    Me.CampaignNM = .GetFieldValue(objDataSet, "Campaign_Nm")
                    Me.RgnCD = .GetFieldValue(objDataSet, "Rgn_CD")
                    Me.OrphanFlg = .GetFieldValue(objDataSet, "Orphan_Flg")
                    Me.MthTaxFrAmt = .GetFieldValue(objDataSet, "Mth_Tax_Fr_Amt")
                    Me.AnnlTaxFrAmt = .GetFieldValue(objDataSet, "Annl_Tax_Fr_Amt")
                    Me.EvtTypCd = .GetFieldValue(objDataSet, "Evt_Typ_Cd")

                    ' ToString turns whatever GetFieldValue returns into text before the String
                    ' properties receive it.
                    Me.Usual_Intermediary_DisplayName = .GetFieldValue(objDataSet, "Usual_Intermediary_DisplayName").ToString
                    Me.Usual_Intermediary_Number = .GetFieldValue(objDataSet, "Usual_Intermediary_Number").ToString


                    ' Writing the field directly bypasses the CVI setter, so this line alone does
                    ' not change IsDirty.
                    Me.m_strCVI = .GetFieldValue(objDataSet, "CVI").ToString
                    ' The value is converted to text and then parsed with CDate. An empty or
                    ' non-date string raises InvalidCastException, which the Catch below rewraps.
                    Me.m_dtmApplicableDate = CDate(.GetFieldValue(objDataSet, "APP_DT").ToString)

                    ' The fifth benefit type goes through ToString like the intermediary columns.
                    ' The amount on the next line relies on implicit conversion instead.
                    Me.BenTypCD5 = .GetFieldValue(objDataSet, "FIFTH_BEN_TYP_CD").ToString
                    Me.BenAmt5 = .GetFieldValue(objDataSet, "FIFTH_BEN_AMT")

                    ' This is reached only after every column above has been read and converted
                    ' without error.
                    bOK = True
                End With

            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            End Try
            Return bOK

        End Function

        ''' <summary>
        ''' Points the object at an activity ID and reloads its fields from the database. It returns
        ''' True only when a row is found and copied, and in that case it clears the dirty flag.
        ''' </summary>
        Public Function Refresh(ByVal ActivityID As String) As Boolean
            Dim dsData As DataSet = Nothing
            Dim bOK As Boolean = False
            Try
                MyBase.Token = MyBase.Token
                ' The key is stored before the lookup. If no row exists, ActivityID still changes
                ' to the new value, the other fields keep their old values, the dirty flag is
                ' untouched, and the method returns False.
                m_strActivityID = ActivityID
                ' This fetch uses the key just stored, which is also the key Update later sends.
                dsData = Me.GetLeadDetail(ActivityID)
                If SQLFunctions.HasData(dsData, 0) Then
                    If Me.SetPropertyValues(dsData) Then
                        ' The flag must be cleared after SetPropertyValues, because its setter
                        ' calls have just marked the object dirty.
                        Me.IsDirty = False
                        bOK = True
                    End If
                End If
            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            Finally
                dsData = Nothing
            End Try
            Return bOK
        End Function
        ''' <summary>
        ''' Writes the object back only when a setter has marked it dirty. A clean object returns
        ''' False without calling the database.
        ''' </summary>
        Public Function Update() As Boolean
            Dim bOK As Boolean = False
            Try
                If MyBase.IsDirty = True Then
                    ' The arguments are positional and must follow UpdateLeadDetail's order. CVI
                    ' and ApplicableDate are taken from their fields. ActivityID comes from the
                    ' last Refresh.
                    If Me.UpdateLeadDetail(ActivityID, BusUntCD, LeadTypCD, SrcCD, PolTypCD, LeadNR, CollatSecurFlg, _
                    ClmAmt, DthDt, SubmitDt, BenAmt1, BenTypCD1, BenAmt2, BenTypCD2, BenAmt3, BenTypCD3, BenAmt4, BenTypCD4, _
                    DceasBirthDt, DceasNM, DceasPtyNr, LettCD, ContFlg, MatrtyDt, PolNr, CampaignNM, RgnCD, OrphanFlg, _
                    MthTaxFrAmt, AnnlTaxFrAmt, EvtTypCd, Usual_Intermediary_DisplayName, Usual_Intermediary_Number, m_strCVI, m_dtmApplicableDate, BenAmt5, BenTypCD5) Then
                        ' The flag is cleared only on a reported success. After a False result it
                        ' stays set, so a later call to Update sends the same values again.
                        MyBase.IsDirty = False
                        bOK = True
                    End If
                End If
            Catch ex As System.Exception
                Throw New Exception(ex.ToString)
            End Try
            Return bOK
        End Function

        ''' <summary>
        ''' Passes the connection token and trace setting to DataServices. All the data methods
        ''' above use that token through MyBase.Token.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal LogTrace As Boolean)
            MyBase.New(Token, LogTrace)
        End Sub

#End Region

#End Region


    End Class

End Namespace
