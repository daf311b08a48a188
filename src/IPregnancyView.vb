' Declares what a pregnancy view must provide: data binding (optionally by participant and
' pregnancy Guid), header refresh, a pre-pregnancy BMI calculation, and read-only access to the
' current participant, pregnancy and participant list.
Imports TALMEBEX.SystemAdminClinicServices.CSView
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports bc = TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities

Public Interface IPregnancyView

#Region "Methods"


    Sub BindData()
    Sub SetFocus()
    Sub PopulateInfantBorn()
    Sub BindParticipantHeaderData()
    ReadOnly Property Participants() As ClientList(Of bc.cParticipant)
    ReadOnly Property CurrentPregnancy() As bc.cPregnancy
    ReadOnly Property CurrentParticipant() As bc.cParticipant
    ''' <summary>
    ''' Overloads the parameterless BindData by taking participant and pregnancy identifiers.
    ''' </summary>
    Sub BindData(ByVal partid As Guid, ByVal pregnancy As Guid)
    Sub PrepareToClose()
    Sub CalculatePrePregnancyBmi()
    Sub UpdateParticipantHeaderData()
#End Region


End Interface
