Namespace ClientServices.Documents
   ''' <summary>
   ''' Collection of Note items for one parent key. Phones, Banks and Addresses each build one
   ''' lazily and call Refresh on it.
   ''' </summary>
   <Serializable()> Public Class Notes
      Inherits Data.DataServicesCollection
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
      Public Function CreateBank() As Note
         ' Creates and returns a Note in the same mode as the collection, adds it to the list and
         ' marks the collection dirty.
         Dim mvarNew As Note = Nothing
         Dim noteNew As Note = Nothing
         Try

            If Me.UseTransactions Then
               mvarNew = New Note(DataTransaction, ParentKey)
            Else
               mvarNew = New Note(Me.Token, Me.LogTrace, ParentKey)
            End If
            Me.List.Add(mvarNew)
            Me.IsDirty = True
            ' noteNew keeps the reference, so clearing mvarNew in Finally leaves the return value
            ' intact.
            noteNew = mvarNew
         Catch e As Exception
            ' Any error comes back as a plain Exception with the original's full text, not its
            ' type.
            Throw New Exception(e.ToString)
         Finally
            mvarNew = Nothing
         End Try
         Return noteNew
      End Function

#Region " Sub GetDataSet "
      '	 ****************************************************************************
      '	 GetDataSet
      ' 
      '		
      '	CHANGE HISTORY
      '	
      '	  Date       Reason for Change
      '	 ------      ----------------------------------------------------------------
      '	02/15/01     Original Code
      '	 ****************************************************************************
#End Region
      Public Overrides Function GetDataSet() As DataSet

         Dim dsList As DataSet = MyBase.GetDataSet()
         Dim objThing As Note
         Try
            If Me.UseTransactions Then
               objThing = New Note(DataTransaction, ParentKey)
            Else
               objThing = New Note(Me.Token, Me.LogTrace, ParentKey)
            End If
            dsList = objThing.GetNotes(ParentKey)

         Catch e As Exception
            Throw New Exception(e.ToString)
         Finally
            objThing = Nothing

         End Try

         Return dsList
      End Function

      '  ****************************************************************************
      '  PopulateItemProperties
      '	This function is called when the collection is first created. 
      '	It matches up the item in the grid with the row from the datastore
      ' once a row is correlated we can set the property values of the 
      ' "item" (Note in this case).  
      '  CHANGE HISTORY
      '
      '    Date       Reason for Change
      '   ------      ----------------------------------------------------------------
      '  04/30/02     original code
      '  ****************************************************************************
      Public Overrides Function PopulateItemProperties(ByRef Item As Object, ByVal DataRow As System.Data.DataRow) As Boolean
         ' The base result is overwritten. Item becomes a new Note, returned through ByRef and
         ' filled from DataRow.
         Dim rtn As Boolean = MyBase.PopulateItemProperties(Item, DataRow)
         Dim objNote As Note

         Try
            If Me.UseTransactions Then
               Item = New Note(DataTransaction, ParentKey)
            Else
               Item = New Note(Me.Token, Me.LogTrace, Me.ParentKey)
            End If
            objNote = CType(Item, Note)
            rtn = objNote.SetPropertyValues(DataRow)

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
            ' A False from the base is treated as nothing to save and reported as success.
            If (MyBase.UpdateItem(Item) = True) Then
               blnRetVal = CType(Item, Note).Update()
            Else
               blnRetVal = True  'Item did'nt need to get updated
            End If

         Catch e As Exception
            Throw New Exception(e.ToString)
         End Try

         Return blnRetVal
      End Function
#Region "Construction"
#Region " New "
      '	 ****************************************************************************
      '	 New (Overload)
      '		
      '		This Version of the constructor is meant for standalone objects.
      '		They are not generally used by robotics but can be used
      '		for batch process or any non web related object. 
      '	CHANGE HISTORY
      '	
      '	  Date       Reason for Change
      '	 ------      ----------------------------------------------------------------
      '	02/15/01     Original Code
      '	 ****************************************************************************
#End Region
      ''' <summary>
      ''' Standalone overload, reachable only inside this assembly.
      ''' </summary>
      Friend Sub New(ByVal Token As String, ByVal LogTrace As Boolean, ByVal ParentKey As String)
         MyBase.New(Token, LogTrace, ParentKey)
      End Sub

#Region " New "
      '	 ****************************************************************************
      '	 New (Overload)
      '		
      '		This Version of the constructor is meant for use in conjunction
      '		with CDOMS.  This objects all use a DataTransaction to manage
      '		a pool of database connections.
      '	CHANGE HISTORY
      '	
      '	  Date       Reason for Change
      '	 ------      ----------------------------------------------------------------
      '	02/15/01     Original Code
      '	 ****************************************************************************
#End Region
      ''' <summary>
      ''' Notes built from here share the caller's DataTransaction.
      ''' </summary>
      Friend Sub New(ByVal Transaction As Data.DataTransaction, ByVal ParentKey As String)
         MyBase.New(Transaction, ParentKey)
      End Sub
#End Region
   End Class
End Namespace
