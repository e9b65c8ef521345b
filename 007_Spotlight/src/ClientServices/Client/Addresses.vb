Imports Spotlight.ClientServices.Documents

Namespace ClientServices.Client
    ''' <summary>
    ''' Collection of Address items under one parent key. It uses the shared DataTransaction when
    ''' UseTransactions is set and standalone Token and LogTrace otherwise.
    ''' </summary>
    <Serializable()> Public Class Addresses
        Inherits Data.DataServicesCollection

#Region " Class Data "
        Private m_colNotes As Notes
#End Region

#Region "Notes Collection"
        Public ReadOnly Property Notes() As Notes
            Get
                ' Lazy and cached. The first access fixes the transaction mode and loads every
                ' note in one Refresh.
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
        ''' An entry that is not an Address makes this cast throw.
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) As Address
            Get
                Return CType(Me.List(index), Address)
            End Get
        End Property
#End Region

#Region "Create"

        '	 ****************************************************************************
        '	 CreateAddress
        '		
        '		
        '	CHANGE HISTORY
        '	
        '	  Date       Reason for Change
        '	 ------      ----------------------------------------------------------------
        '	02/15/01     Original Code
        '	 ****************************************************************************
        Public Function CreateAddress() As Address
            'Factory method, Create a new object and set the current object as the parent
            'This forces the user to create the right class
            Dim temp As Address = Nothing
            Try
                If Me.UseTransactions Then
                    temp = New Address(DataTransaction, ParentKey)
                Else
                    temp = New Address(Me.Token, Me.LogTrace, Me.ParentKey)
                End If
                ' The new Address belongs to this list. IsDirty flags the collection for saving.
                Me.List.Add(temp)
                Me.IsDirty = True
                ' The value returned here is fixed before Finally clears temp.
                Return temp
            Catch ex As Exception
                ' Rethrown as a plain Exception carrying the original text, so the specific type
                ' cannot be caught upstream.
                Throw New Exception(ex.ToString)
            Finally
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
        '  04/29/02     original code
        '  ****************************************************************************
#End Region
        Public Overrides Function GetDataSet() As DataSet

            Dim dsList As DataSet = MyBase.GetDataSet()
            Dim objThing As Address
            Try
                If Me.UseTransactions Then
                    objThing = New Address(DataTransaction, ParentKey)
                Else
                    objThing = New Address(Me.Token, Me.LogTrace, ParentKey)
                End If


                ' The rows come from GetAddresses and replace the base result.
                dsList = objThing.GetAddresses("0") 'get the contents of the table

            Catch e As Exception
                Throw New Exception(e.ToString)
            Finally
                objThing = Nothing

            End Try

            Return dsList
        End Function

        Public Overrides Function PopulateItemProperties(ByRef Item As Object, ByVal DataRow As System.Data.DataRow) As Boolean
            ' This result is overwritten. What counts is SetPropertyValues below, on the new
            ' Address handed back through the ByRef Item.
            Dim rtn As Boolean = MyBase.PopulateItemProperties(Item, DataRow)

            Try
                If Me.UseTransactions Then
                    Item = New Address(DataTransaction, ParentKey)
                Else
                    Item = New Address(Me.Token, Me.LogTrace, Me.ParentKey)
                End If
                rtn = CType(Item, Address).SetPropertyValues(DataRow)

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
                ' A False from the base means no save was needed, and it is returned as True.
                If (MyBase.UpdateItem(Item) = True) Then
                    blnRetVal = CType(Item, Address).Update()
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
        '  04/29/02     original code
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
        '  04/29/02     original code
        '  ****************************************************************************
#End Region
        ''' <summary>
        ''' Friend, so it is reachable only inside this assembly. Items built from here share the
        ''' given transaction.
        ''' </summary>
        Friend Sub New(ByVal Transaction As Data.DataTransaction, ByVal ParentKey As String)
            MyBase.New(Transaction, ParentKey)
        End Sub
    End Class
End Namespace
