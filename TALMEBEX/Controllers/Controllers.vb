Imports System.Runtime.Serialization
Imports TALMEBEX.ErrorMessageController.Interface
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.RiskController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities

Namespace ErrorMessageController.Interface

    ''' <summary>
    ''' How a message counts: a UserError blocks Save, the others only inform.
    ''' </summary>
    Public Enum ErrorPriority
        UserError
        Warning
        Information
    End Enum

End Namespace

Namespace ErrorMessageController.Interface.BusinessEntities

    <DataContract()> _
    Public Class cErrorMessage
        <DataMember()> Public Property ErrorMessageId As Integer
        ''' <summary>
        ''' The text shown to the user; {0}-style placeholders are filled by the caller.
        ''' </summary>
        <DataMember()> Public Property PublicErrorDc As String
        <DataMember()> Public Property MessageBoxType As ErrorPriority?
    End Class

End Namespace

Namespace ErrorMessageController.Interface.Services

    Public Interface IErrorMessageService
        ''' <summary>
        ''' A new copy of the message each call, so that the caller may format it in place.
        ''' </summary>
        Function GetErrorMessage(ByVal errorMessageId As Integer) As cErrorMessage
    End Interface

End Namespace

Namespace RiskController.Interface.BusinessEntities

    <DataContract()> _
    Public Class cParticipantRiskCode
        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property RiskCd As String
        <DataMember()> Public Property Status As String
        <DataMember()> Public Property Description As String
    End Class

End Namespace

Namespace RiskController.Interface.Services

    Public Interface IRiskService
        Function GetRisk(ByVal riskCode As String) As cParticipantRiskCode
    End Interface

End Namespace

Namespace SystemParameterController.Interface.BusinessEntities

    <DataContract()> _
    Public Class cSystemParameter
        <DataMember()> Public Property Name As String
        <DataMember()> Public Property PairMin As Decimal?
        <DataMember()> Public Property PairMax As Decimal?
        <DataMember()> Public Property CharacterValue As String
    End Class

End Namespace

Namespace SystemParameterController.Interface.Services

    Public Interface ISystemParameterService
        Function GetSystemParameter(ByVal name As String) As cSystemParameter
    End Interface

End Namespace

Namespace LAClinicCountiesController.Interface.BusinessEntities

    ''' <summary>
    ''' A clinic of the county list; the Pregnancy panel only declares a list of them.
    ''' </summary>
    Public Class cClinicList
    End Class

End Namespace
