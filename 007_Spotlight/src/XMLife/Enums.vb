' Holds three two-member enums, each starting at zero.
Namespace XMLife
	Module Enums
        Enum PartyType
            Person
            Institution
        End Enum 'PartyType

        Enum ClassMode
            Insert
            Update
        End Enum 'ClassMode

        ''' <summary>
        ''' Public, yet the module's default Friend access keeps it within this assembly.
        ''' </summary>
        Public Enum PhoneType
            Phone
            Email
        End Enum 'PhoneType

	End Module 'Enums
End Namespace
