Imports System.Runtime.Serialization
Imports System.Xml
Imports TALMEBEX.ClinicServicesDataModule.Interface.BusinessEntities
Imports TALMEBEX.ClinicServicesDataModule.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.RiskController.Interface.BusinessEntities
Imports TALMEBEX.RiskController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.Services

Namespace ClinicServicesDataModule

    ''' <summary>
    ''' What the clinic's data file holds: the benefit family and the reference data.
    ''' </summary>
    <DataContract()> _
    Public Class cClinicData
        ''' <summary>
        ''' The DataMember properties are what DataContractSerializer reads from and writes to the
        ''' data file. A property without the attribute would be neither loaded nor saved.
        ''' </summary>
        <DataMember()> Public Property Family As cBenefitFamily
        <DataMember()> Public Property ErrorMessages As List(Of cErrorMessage)
        <DataMember()> Public Property SystemParameters As List(Of cSystemParameter)
        <DataMember()> Public Property RiskCodes As List(Of cParticipantRiskCode)
        <DataMember()> Public Property UnitAccess As List(Of UnitAccess)
    End Class

    ''' <summary>
    ''' Serves the family and the reference data from the clinic's data file, and writes the
    ''' family back to it on save.
    ''' </summary>
    Public Class ClinicDataService
        Implements IClinicServicesDataModuleService, IErrorMessageService, IRiskService, ISystemParameterService, IUnitAccessService

        ''' <summary>
        ''' One shared serializer for cClinicData serves both the constructor's read and
        ''' SaveBenefitFamily's write.
        ''' </summary>
        Private Shared ReadOnly Serializer As New DataContractSerializer(GetType(cClinicData))
        Private ReadOnly _dataFile As String
        ''' <summary>
        ''' The whole file is kept in memory. BenefitFamily hands out this same Family object, so
        ''' the edits the panels make are exactly what SaveBenefitFamily writes back.
        ''' </summary>
        Private ReadOnly _data As cClinicData

        Public Sub New(ByVal dataFile As String)
            _dataFile = dataFile
            ' The file is read once, in the constructor. A missing file makes OpenRead throw, so
            ' CreateShell fails before any form exists.
            Using reader As IO.Stream = IO.File.OpenRead(dataFile)
                _data = DirectCast(Serializer.ReadObject(reader), cClinicData)
            End Using
        End Sub

        Public ReadOnly Property BenefitFamily() As cBenefitFamily Implements IClinicServicesDataModuleService.BenefitFamily
            Get
                Return _data.Family
            End Get
        End Property

        ''' <summary>
        ''' An auto property that is not part of cClinicData. Its value lives only in memory and is
        ''' never written to the file.
        ''' </summary>
        Public Property InfantBornList() As ClientList(Of cInfantBorn) Implements IClinicServicesDataModuleService.InfantBornList

        ''' <summary>
        ''' Stamps the new and changed pregnancy records, writes the data file and makes the
        ''' records stand as saved.
        ''' </summary>
        Public Sub SaveBenefitFamily() Implements IClinicServicesDataModuleService.SaveBenefitFamily
            ' The pregnancies are gathered into a list once, so the same records are stamped
            ' before the write and accepted after it.
            Dim pregnancies As List(Of cPregnancy) = BenefitFamily.Participants.SelectMany(Function(p) p.cPregnancyList).ToList()
            ' Only new or changed pregnancies get stamped, with the UTC time and the Windows user
            ' name. Unchanged ones keep their earlier stamp.
            For Each pregnancy As cPregnancy In pregnancies.Where(Function(p) p.isNew OrElse p.isChanged)
                pregnancy.ModifyDt = Date.UtcNow
                pregnancy.ModifiedUserName = Environment.UserName
            Next
            ' XmlWriter.Create overwrites the data file with the whole cClinicData, not just the
            ' family. Indent keeps the XML readable.
            Using writer As XmlWriter = XmlWriter.Create(_dataFile, New XmlWriterSettings With {.Indent = True})
                Serializer.WriteObject(writer, _data)
            End Using
            ' Changes are accepted only after the write succeeds. If writing throws, the records
            ' keep their new or changed state and can be saved again.
            pregnancies.ForEach(Sub(p) p.AcceptChanges())
        End Sub

        Public Function GetErrorMessage(ByVal errorMessageId As Integer) As cErrorMessage Implements IErrorMessageService.GetErrorMessage
            ' First throws InvalidOperationException when no message has the id. The copy returned
            ' means a caller's changes never reach the stored list or the file.
            Dim message As cErrorMessage = _data.ErrorMessages.First(Function(m) m.ErrorMessageId = errorMessageId)
            Return New cErrorMessage With {.ErrorMessageId = message.ErrorMessageId, .PublicErrorDc = message.PublicErrorDc, .MessageBoxType = message.MessageBoxType}
        End Function

        Public Function GetRisk(ByVal riskCode As String) As cParticipantRiskCode Implements IRiskService.GetRisk
            ' Like the other two lookups below, this returns Nothing when no entry matches, unlike
            ' GetErrorMessage.
            Return _data.RiskCodes.FirstOrDefault(Function(r) r.RiskCd.IsEqual(riskCode))
        End Function

        Public Function GetSystemParameter(ByVal name As String) As cSystemParameter Implements ISystemParameterService.GetSystemParameter
            Return _data.SystemParameters.FirstOrDefault(Function(p) p.Name.IsEqual(name))
        End Function

        Public Function GetUnitAccess(ByVal unitName As String) As UnitAccess Implements IUnitAccessService.GetUnitAccess
            Return _data.UnitAccess.FirstOrDefault(Function(a) a.UnitName.IsEqual(unitName))
        End Function

    End Class

End Namespace
