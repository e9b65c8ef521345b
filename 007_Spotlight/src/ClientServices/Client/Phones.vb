Imports Spotlight.ClientServices.Documents

Namespace ClientServices.Client
    ''' <summary>
    ''' Collection of Phone items that share one parent key. Every item it creates, loads or updates
    ''' is built in the same mode as the collection: on the shared DataTransaction when
    ''' UseTransactions is set, otherwise standalone with Token and LogTrace.
    ''' </summary>
    <Serializable()> Public Class Phones
        Inherits Data.DataServicesCollection

#Region " Class Data "
        Private m_colNotes As Notes
#End Region

#Region "Notes Collection"
        Public ReadOnly Property Notes() As Notes
            Get
                ' Built on first access and then cached, so later reads reuse the same collection
                ' and its loaded rows. Whether it uses the transaction is fixed at that first
                ' access.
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
        ''' An index outside the list throws from List, and an entry that is not a Phone throws
        ''' InvalidCastException.
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) As Phone
            Get
                Return CType(Me.List(index), Phone)
            End Get
        End Property
#End Region

#Region "Create"

        '	 ****************************************************************************
        '	 CreatePhone
        '		
        '		
        '	CHANGE HISTORY
        '	
        '	  Date       Reason for Change
        '	 ------      ----------------------------------------------------------------
        '	02/15/01     Original Code
        '	 ****************************************************************************
        Public Function CreatePhone() As Phone
            'Factory method, Create a new object and set the current object as the parent
            'This forces the user to create the right class
            Dim temp As Phone = Nothing
            Try
                If Me.UseTransactions Then
                    temp = New Phone(DataTransaction, ParentKey)
                Else
                    temp = New Phone(Me.Token, Me.LogTrace, Me.ParentKey)
                End If
                ' The item goes into the list before it is returned so the collection will save
                ' it. IsDirty marks the collection as holding unsaved changes.
                Me.List.Add(temp)
                Me.IsDirty = True
                Return temp
            Catch ex As Exception
                ' Every error is rethrown as a plain Exception whose message is the full text of
                ' the original, stack trace included, so callers cannot catch by the original
                ' type.
                Throw New Exception(ex.ToString)
            Finally
                ' The return value is taken before Finally runs, so clearing temp does not change
                ' what the caller receives.
                temp = Nothing
            End Try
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
            Dim objThing As Phone
            Try
                If Me.UseTransactions Then
                    objThing = New Phone(DataTransaction, ParentKey)
                Else
                    objThing = New Phone(Me.Token, Me.LogTrace, ParentKey)
                End If


                ' This replaces the base result. If GetPhones throws, the wrapped exception
                ' escapes and nothing is returned.
                dsList = objThing.GetPhones("0") 'get the contents of the table

            Catch e As Exception
                Throw New Exception(e.ToString)
            Finally
                objThing = Nothing

            End Try

            Return dsList
        End Function

        Public Overrides Function UpdateItem(ByVal Item As Data.DataServices) As Boolean
            'Override UpdateItem to call the correct version of Update(),create,Update,Delete,getDataSet() 
            ' from within the collection object. Note that a version of the 
            ' GetDataSet() must also be added to the class specific to the item in the collection
            Dim blnRetVal As Boolean = False
            Try
                ' A False from the base means the item needed no save, and that is reported as
                ' success.
                If (MyBase.UpdateItem(Item) = True) Then
                    blnRetVal = CType(Item, Phone).Update()
                Else
                    blnRetVal = True  'Item did'nt need to get updated
                End If

            Catch e As Exception
                Throw New Exception(e.ToString)
            End Try

            Return blnRetVal
        End Function

        '  ****************************************************************************
        '  PopulateItemProperties
        '	This function is called when the collection is first created. 
        '	It matches up the item in the grid with the row from the datastore
        ' once a row is correlated we can set the property values of the 
        ' "item" (Phone in this case).  
        '  CHANGE HISTORY
        '
        '    Date       Reason for Change
        '   ------      ----------------------------------------------------------------
        '  04/29/02     original code
        '  ****************************************************************************
        Public Overrides Function PopulateItemProperties(ByRef Item As Object, ByVal DataRow As System.Data.DataRow) As Boolean
            ' The base call still runs first, but its result is overwritten below. Item is
            ' replaced with a new Phone, which reaches the caller through ByRef.
            Dim rtn As Boolean = MyBase.PopulateItemProperties(Item, DataRow)

            Try
                If Me.UseTransactions Then
                    Item = New Phone(DataTransaction, ParentKey)
                Else
                    Item = New Phone(Me.Token, Me.LogTrace, Me.ParentKey)
                End If
                rtn = CType(Item, Phone).SetPropertyValues(DataRow)

            Catch e As Exception
                Throw New Exception(e.ToString)
            End Try

            Return rtn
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
        '  04/29/02     original code
        '  ****************************************************************************
#End Region
        ''' <summary>
        ''' Friend, so only code in this assembly can build the collection. Use this overload for
        ''' standalone work outside a shared transaction.
        ''' </summary>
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
        '  04/29/02     original code
        '  ****************************************************************************
#End Region
        Friend Sub New(ByVal Transaction As Data.DataTransaction, ByVal ParentKey As String)
            MyBase.New(Transaction, ParentKey)
        End Sub
    End Class
End Namespace
