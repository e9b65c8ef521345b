Imports Spotlight.ClientServices.Documents

Namespace ClientServices.Client
    ''' <summary>
    ''' Collection of Bank items for one parent key. Creation, loading and updates all follow
    ''' UseTransactions, using either the shared DataTransaction or the Token and LogTrace pair.
    ''' </summary>
    <Serializable()> Public Class Banks
        Inherits Data.DataServicesCollection

#Region " Class Data "
        Private m_colNotes As Notes
#End Region

#Region "Notes Collection"
        Public ReadOnly Property Notes() As Notes
            Get
                ' Created once and cached. Refresh loads all notes in one call, so later reads do
                ' not go back to the database.
                If m_colNotes Is Nothing Then
                    ' No Notes yet.  Create the collection.
                    If Me.UseTransactions Then
                        m_colNotes = New Notes(DataTransaction, ParentKey)
                    Else
                        m_colNotes = New Notes(Me.Token, Me.LogTrace, Me.ParentKey)
                    End If
                    'Basically what it does is read all the notes from the DB on their initiation
                    'in order to reduce calls to the DB
                    m_colNotes.Refresh()
                End If
                Return m_colNotes
            End Get
        End Property
#End Region

#Region "Default property"
        ''' <summary>
        ''' Throws InvalidCastException if the entry at index is not a Bank.
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) As Bank
            Get
                Return CType(Me.List(index), Bank)
            End Get
        End Property
#End Region

#Region "Create"

        '  ****************************************************************************
        '  CreateBank
        '    
        '    
        '  CHANGE HISTORY
        '  
        '    Date       Reason for Change
        '   ------      ----------------------------------------------------------------
        '  02/15/01     Original Code
        '  ****************************************************************************
        Public Function CreateBank() As Bank
            'Factory method, Create a new object and set the current object as the parent
            'This forces the user to create the right class
            Dim temp As Bank = Nothing
            ' The result is kept apart from temp, so clearing temp in Finally still leaves a value
            ' to return.
            Dim bankNew As Bank = Nothing
            Try
                If Me.UseTransactions Then
                    temp = New Bank(DataTransaction, ParentKey)
                Else
                    temp = New Bank(Me.Token, Me.LogTrace, Me.ParentKey)
                End If
                ' Adding to the list and setting IsDirty is what makes a later save include the
                ' new Bank.
                Me.List.Add(temp)
                Me.IsDirty = True
                bankNew = temp
            Catch ex As Exception
                ' The original exception type is lost here. Only its text survives, inside a new
                ' Exception.
                Throw New Exception(ex.ToString)
            Finally
                temp = Nothing
            End Try
            Return bankNew
        End Function
#End Region

#Region " Sub GetDataSet "
        '  ****************************************************************************
        '  GetDataSet
        '
        '
        '  CHANGE HISTORY
        '
        '    Date       Reason for Change
        '   ------      ----------------------------------------------------------------
        '  04/30/02     MPM convention--Originial code
        '  ****************************************************************************
#End Region
        Public Overrides Function GetDataSet() As DataSet

            Dim dsList As DataSet = MyBase.GetDataSet()
            Dim objBank As Bank
            Try
                If Me.UseTransactions Then
                    objBank = New Bank(DataTransaction, ParentKey)
                Else
                    objBank = New Bank(Me.Token, Me.LogTrace, ParentKey)
                End If


                ' The base DataSet is discarded and replaced by the rows from GetBanks.
                dsList = objBank.GetBanks("0") 'get the contents of the table

            Catch e As Exception
                Throw New Exception(e.ToString)
            Finally
                objBank = Nothing

            End Try

            Return dsList
        End Function

        '  ****************************************************************************
        '  PopulateItemProperties
        '	This function is called when the collection is first created. 
        '	It matches up the item in the grid with the row from the datastore
        ' once a row is correlated we can set the property values of the 
        ' "item" (Bank in this case).  
        '  CHANGE HISTORY
        '
        '    Date       Reason for Change
        '   ------      ----------------------------------------------------------------
        '  04/30/02     original code
        '  ****************************************************************************
        Public Overrides Function PopulateItemProperties(ByRef Item As Object, ByVal DataRow As System.Data.DataRow) As Boolean
            ' The base result is ignored. The returned flag comes only from SetPropertyValues on
            ' the freshly built Bank.
            Dim rtn As Boolean = MyBase.PopulateItemProperties(Item, DataRow)

            Try
                If Me.UseTransactions Then
                    ' Item is ByRef, so the caller's reference now points at this new Bank and not
                    ' at whatever was passed in.
                    Item = New Bank(DataTransaction, ParentKey)
                Else
                    Item = New Bank(Me.Token, Me.LogTrace, Me.ParentKey)
                End If
                rtn = CType(Item, Bank).SetPropertyValues(DataRow)

            Catch e As Exception
                Throw New Exception(e.ToString)
            End Try

            Return rtn
        End Function

        Public Overrides Function UpdateItem(ByVal Item As Data.DataServices) As Boolean
            'Override UpdateItem to call the correct version of Update(),create,Update,Delete,getDataSet() 
            ' from within the collection object. Note that a version of the 
            ' GetDataSet() must also be added to the class specific to the item in the collection
            Dim blnRetVal As Boolean = False
            Try
                ' Update runs only when the base reports a change. Otherwise the result is True
                ' without touching the database.
                If (MyBase.UpdateItem(Item) = True) Then
                    blnRetVal = CType(Item, Bank).Update()
                Else
                    blnRetVal = True  'Item did'nt need to get updated
                End If

            Catch e As Exception
                Throw New Exception(e.ToString)
            End Try

            Return blnRetVal
        End Function

#Region " New "
        '  ****************************************************************************
        '	 New (Overload)
        '		
        '		This Version of the constructor is meant for standalone objects.
        '		They are not generally used by robotics but can be used
        '		for batch process or any non web related object. 
        '  CHANGE HISTORY
        '
        '    Date       Reason for Change
        '   ------      ----------------------------------------------------------------
        '  04/30/02     original code
        '  ****************************************************************************
#End Region
        Friend Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ParentKey As String)
            MyBase.New(Token, LogTrace, ParentKey)
        End Sub

#Region " New "
        '  ****************************************************************************
        '	 New (Overload)
        '		
        '		This Version of the constructor is meant for use in conjunction
        '		with CDOMS.  This objects all use a DataTransaction to manage
        '		a pool of database connections.
        '  CHANGE HISTORY
        '
        '    Date       Reason for Change
        '   ------      ----------------------------------------------------------------
        '  04/30/02     original code
        '  ****************************************************************************
#End Region
        ''' <summary>
        ''' Items built from this collection join the same DataTransaction, so their work commits or
        ''' rolls back together.
        ''' </summary>
        Friend Sub New(ByVal Transaction As Data.DataTransaction, ByVal ParentKey As String)
            MyBase.New(Transaction, ParentKey)
        End Sub
    End Class
End Namespace
