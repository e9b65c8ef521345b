' Maps a client's bank accounts between the Client object model and XMLifE Holding/Banking
' elements. WriteXMLifE emits one Holding with HoldingTypeCode tc 7 for each bank that has a
' BankID and links it to the party through AppliesToPartyID. SetProperties works in the other
' direction: it scans Holding nodes, keeps the tc 7 holdings whose Banking element points at this
' party's id, and copies their fields onto new or existing Bank objects through SetBankProperties.
' The class mode decides whether every matched node creates a bank or is first matched to an
' existing bank by BankID. Bank type and bank name lookups use the DataTransaction.
Option Strict On
Option Explicit On 

Imports ADODB
Imports System.Xml

Imports Spotlight.Data
Imports Spotlight.ClientServices
Imports Spotlight.ClientServices.Client

Namespace XMLife

	Friend Class Banks
        Implements Data.IDataTransaction

#Region " Local Variables "

		Private m_blnLogTrace As Boolean
		Private m_strToken As String
        Private m_objXMLPartyNode As XmlNode  'the party node (institution or person) that will provide the placeholder for the banks
        ''' <summary>
        ''' In Insert mode SetProperties creates a Bank for each matching node; in any other mode it
        ''' first looks for an existing Bank with the same BankID.
        ''' </summary>
        Private m_enumClassMode As Enums.ClassMode
        ''' <summary>
        ''' True only when the DataTransaction constructor was used; it controls whether the
        ''' DataTransaction property returns the stored transaction or Nothing.
        ''' </summary>
        Private m_blnUseTransactions As Boolean
        Private m_objDataTransaction As DataTransaction

#End Region

#Region "Properties"

        Private ReadOnly Property Token() As String
            Get
                Return Me.m_strToken
            End Get
        End Property
        Private ReadOnly Property ClassMode() As Enums.ClassMode
            Get
                Return Me.m_enumClassMode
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
        Private Property XMLPartyNode() As XmlNode
			Get
                Return Me.m_objXMLPartyNode
			End Get
            Set(ByVal Value As XmlNode)
                Me.m_objXMLPartyNode = Value
			End Set
		End Property
		
#End Region

#Region "Functions"

		''' <summary>
		''' Copies only the elements that are present, so fields absent from the Banking node keep
		''' their current values on the Bank. BankAcctType is read only when it carries a tc
		''' attribute. The result is True whenever no exception occurs, and wrong-code errors from
		''' the lookups propagate unchanged.
		''' </summary>
		Private Function SetBankProperties(ByRef Bank As Bank, ByVal XMLNode As XmlNode) As Boolean
			Dim blnSuccess As Boolean = False
			Try
                With Bank
                    If XMLLifeFunctions.HasElement(XMLNode, "AccountNumber") Then XMLLifeFunctions.SetValue(.Number, XMLNode, "AccountNumber")
                    If XMLLifeFunctions.HasElement(XMLNode, "BankAcctType", "tc") Then XMLLifeFunctions.SetBankTypeFromTC(.BankType, Me.DataTransaction, XMLNode, "BankAcctType")
                    If XMLLifeFunctions.HasElement(XMLNode, "BankName") Then XMLLifeFunctions.SetBankIDFromDescription(.TLBankID, Me.DataTransaction, XMLNode, "BankName")
                    If XMLLifeFunctions.HasElement(XMLNode, "BankBranchName") Then XMLLifeFunctions.SetValue(.Branch, XMLNode, "BankBranchName")
                    blnSuccess = True
                End With
			Catch ex As SpotlightXMLifeWrongCodeException
				Throw ex
			Catch ex As Exception
				Throw New System.Exception(ex.ToString)
			End Try
			Return blnSuccess
		End Function

        'A Banking node under holding is only written if there is something in it.
        Public Sub WriteXMLifE(ByVal Client As ClientServices.Client.Client, ByRef XMLifeWriter As XmlTextWriter)
            Dim own As Bank
            Try
                For Each own In Client.Banks
                    With own
                        'Only write a Banking node if there is something in it.
                        If .BankID.ToString.Trim.Length > 0 Then
                            XMLifeWriter.WriteStartElement("Holding")
                            ' The Holding id is a new GUID on every write, so only the Banking id
                            ' carries the BankID for later matching.
                            XMLifeWriter.WriteAttributeString("id", System.Guid.NewGuid.ToString)
                            XMLifeWriter.WriteStartElement("HoldingTypeCode")
                            ' tc 7 is the value that SetProperties filters on with
                            ' HoldingTypeCode[@tc='7'], so written holdings are recognised when
                            ' read back.
                            XMLifeWriter.WriteAttributeString("tc", "7")
                            XMLifeWriter.WriteString("Banking")
                            XMLifeWriter.WriteEndElement()
                            XMLifeWriter.WriteStartElement("Banking")
                            ' SetProperties recovers the BankID by removing "Banking_". For
                            ' example, BankID 42 is written as "Banking_42" and is read back as
                            ' "42".
                            XMLifeWriter.WriteAttributeString("id", "Banking_" & .BankID)
                            ' When reading, this attribute is compared with the id attribute of
                            ' the party node given to the constructor.
                            XMLifeWriter.WriteAttributeString("AppliesToPartyID", "Party_" & Client.CLID)
                            XMLifeWriter.WriteElementString("AccountNumber", .Number)
                            XMLLifeFunctions.WriteXMLifE_BankAccountType(XMLifeWriter, Token, LogTrace, "BankAcctType", .BankType)
                            XMLLifeFunctions.WriteXMLifE_BankName(XMLifeWriter, Token, LogTrace, "BankName", .TLBankID)
                            ' RoutingNum is always written empty, and SetBankProperties never
                            ' reads it back.
                            XMLifeWriter.WriteElementString("RoutingNum", "")
                            XMLifeWriter.WriteElementString("BankBranchName", .Branch)
                            XMLifeWriter.WriteEndElement()
                            XMLifeWriter.WriteEndElement()
                        End If
                    End With
                Next
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New System.Exception(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True whenever no exception is raised, including for an empty node list. A False
        ''' from SetBankProperties only ends the loop early, and Holding nodes of another type or
        ''' for another party are skipped without any error.
        ''' </summary>
        Public Function SetProperties(ByRef Client As ClientServices.Client.Client, ByVal HoldingNodeList As XmlNodeList) As Boolean
            Dim blnSuccess As Boolean = False
            Dim blnFound As Boolean = False
            Dim blnRet As Boolean = False
            Try
                With Client
                    Dim objXMLNode As XmlNode
                    For Each objXMLNode In HoldingNodeList
                        Dim strXPath As String = "HoldingTypeCode[@tc='7']"
                        'Make sure it is an Banking record
                        Dim objBankNode As XmlNode = objXMLNode.SelectSingleNode(strXPath)
                        If Not objBankNode Is Nothing Then
                            'Make Sure it is ours
                            strXPath = "Banking[@AppliesToPartyID='" & XMLPartyNode.Attributes.GetNamedItem("id").InnerXml & "']"
                            objBankNode = objXMLNode.SelectSingleNode(strXPath)
                            If Not objBankNode Is Nothing Then
                                ' Insert mode does no matching, so reading the same XML twice adds
                                ' the banks twice.
                                If Me.ClassMode = Enums.ClassMode.Insert Then
                                    Dim objBank As Bank = .Banks.CreateBank
                                    blnSuccess = SetBankProperties(objBank, objBankNode)
                                    If Not blnSuccess Then Exit For
                                Else
                                    blnFound = False
                                    Dim own As Bank
                                    'See if this particular other banking exists.
                                    For Each own In .Banks
                                        ' A Banking element without an id matches no existing bank
                                        ' and falls through to creating a new one.
                                        Dim AttributeNode As XmlNode = objBankNode.Attributes.GetNamedItem("id")
                                        If Not AttributeNode Is Nothing Then
                                            'id="Banking_" & BankID
                                            If own.BankID = AttributeNode.InnerXml.Replace("Banking_", "") Then
                                                blnFound = True
                                                Exit For
                                            End If
                                        End If
                                    Next

                                    'If found ID then set values, if not create new object
                                    If blnFound Then
                                        ' own still refers to the matching bank because Exit For
                                        ' leaves the loop variable set; blnFound ensures a stale
                                        ' value is never used here.
                                        blnSuccess = SetBankProperties(own, objBankNode)
                                    Else
                                        Dim objBank As ClientServices.Client.Bank = .Banks.CreateBank
                                        'Create a new record
                                        blnSuccess = SetBankProperties(objBank, objBankNode)
                                    End If

                                    'Exit for for Failure
                                    If Not blnSuccess Then Exit For
                                End If
                            End If
                        End If
                    Next
                End With
                blnRet = True
            Catch ex As SpotlightXMLifeWrongCodeException
                Throw ex
            Catch ex As Exception
                Throw New System.Exception(ex.ToString)
            End Try
            Return blnRet
        End Function

#End Region

#Region " New "

        ''' <summary>
        ''' Without a transaction the DataTransaction property returns Nothing, and that Nothing is
        ''' what the bank type and bank name lookups in SetBankProperties receive.
        ''' </summary>
        Public Sub New(ByVal Token As String, ByVal ClassMode As Enums.ClassMode, ByVal XMLPartyNode As XmlNode, ByVal LogTrace As Boolean)
            Me.m_blnUseTransactions = False
            Me.m_strToken = Token
            Me.m_enumClassMode = ClassMode
            Me.m_objXMLPartyNode = XMLPartyNode
            Me.m_blnLogTrace = LogTrace
		End Sub

        ''' <summary>
        ''' Token and trace flag are taken from the transaction, which must therefore be non-Nothing
        ''' when it is passed in.
        ''' </summary>
        Public Sub New(ByVal DataTransaction As DataTransaction, ByVal ClassMode As Enums.ClassMode, ByVal XMLPartyNode As XmlNode)
            Me.m_blnUseTransactions = True
            Me.m_objDataTransaction = DataTransaction
            Me.m_enumClassMode = ClassMode
            Me.m_objXMLPartyNode = XMLPartyNode
            Me.m_strToken = Me.DataTransaction.Token
            Me.m_blnLogTrace = Me.DataTransaction.LogTrace
        End Sub

#End Region

#Region " IDataTransaction "

        Public ReadOnly Property UseTransactions() As Boolean Implements Data.IDataTransaction.UseTransactions
            Get
                Return Me.m_blnUseTransactions
            End Get
        End Property

        Public ReadOnly Property DataTransaction() As Data.DataTransaction Implements Data.IDataTransaction.DataTransaction
            Get
                ' Returns Nothing for instances built with the token constructor, even though
                ' m_objDataTransaction is simply unset there.
                If Me.UseTransactions Then Return Me.m_objDataTransaction Else Return Nothing
            End Get
        End Property

#End Region

	End Class
	
End Namespace
