' Contract for a party: its CLID, saving it, and rendering it as XMLifE text.
Namespace XMLife
    Interface IParty
        ReadOnly Property CLID() As String
        Function Save() As Boolean
        Function [GetAsXMLifE]() As String
    End Interface
End Namespace
