Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace ClinicServicesDataModule.Interface.Services

    ''' <summary>
    ''' The benefit family the clinic services panels work on.
    ''' </summary>
    Public Interface IClinicServicesDataModuleService
        ReadOnly Property BenefitFamily() As cBenefitFamily
        ''' <summary>
        ''' The infants last chosen in the infants born pop-up.
        ''' </summary>
        Property InfantBornList() As ClientList(Of cInfantBorn)
        Sub SaveBenefitFamily()
    End Interface

End Namespace
