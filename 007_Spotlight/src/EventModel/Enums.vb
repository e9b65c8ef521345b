Namespace EventModel

    Public Module Enums

        ''' <summary>
        ''' Events has no explicit values, so members count from 0 in listed order: LogTrace is 0,
        ''' CreateXml 12 and BNA_AddNewClient 18; inserting a member anywhere but the end shifts
        ''' every later value.
        ''' </summary>
        <Serializable()> _
        Public Enum Events
            LogTrace
            LogError
            UserLogin
            NewClientSelected
            DynamicDataCollected
            ClientFilterSelected
            PhoneChanged
            AddressChanged
            BankChanged
            NoteChanged
            ContactChanged
            RelationshipChanged
            CreateXml
            EmployeeBenefitsChanged
            PartyIndividualChanged
            RiskBenefitsChanged
            RetirementProvisionChanged
            PersonalIncomeChanged
            BNA_AddNewClient
        End Enum

    End Module

End Namespace
