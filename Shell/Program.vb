Imports HealthInformationExchange
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.ClinicServicesDataModule
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.RiskController.Interface.Services
Imports TALMEBEX.SystemAdminClinicServices.Pregnancy
Imports TALMEBEX.SystemParameterController.Interface.Services

Public Module Program

    ''' <summary>
    ''' Starts the clinic client on the data file beside it, or on the file the first argument
    ''' names.
    ''' </summary>
    <STAThread()> _
    Public Sub Main(ByVal args As String())
        Application.EnableVisualStyles()
        Dim dataFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ClinicData.xml")
        If args.Length > 0 Then dataFile = args(0)
        Application.Run(CreateShell(dataFile))
    End Sub

    ''' <summary>
    ''' Creates the root WorkItem, registers the services and builds the shell with the
    ''' Pregnancy panel in it.
    ''' </summary>
    Public Function CreateShell(ByVal dataFile As String) As ShellForm
        Dim workItem As New WorkItem()
        Dim data As New ClinicDataService(dataFile)
        workItem.Services.Add(Of IClinicServicesDataModuleService)(data)
        workItem.Services.Add(Of IErrorMessageService)(data)
        workItem.Services.Add(Of IRiskService)(data)
        workItem.Services.Add(Of ISystemParameterService)(data)
        workItem.Services.Add(Of IUnitAccessService)(data)
        workItem.Services.Add(Of IEntityTranslatorService)(New EntityTranslatorService())
        workItem.Services.Add(New HIEExchangeClient("HIEExchange.xml"))
        workItem.BuildNew(Of InfantBornPopUp)()
        Dim shell As ShellForm = workItem.BuildNew(Of ShellForm)()
        shell.ShowPanel(workItem.BuildNew(Of Pregnancy)())
        Return shell
    End Function

End Module
