Imports System.Runtime.Serialization
Imports TALMEBEX.CSViewModule.Enumerations
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace ClinicServicesDataModule.Interface.BusinessEntities

    ''' <summary>
    ''' The family that receives WIC benefits, with its participants.
    ''' </summary>
    <DataContract()> _
    Public Class cBenefitFamily

        ''' <summary>
        ''' Created on first read of AlertUpdates; it is not a data member, so it is never sent or
        ''' received with the family.
        ''' </summary>
        Private _alertUpdates As List(Of FamilyAlertUpdateData)

        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property Participants As ClientList(Of cParticipant)

        ''' <summary>
        ''' Builds a new list on each call, leaving out deceased participants and children past the
        ''' age limit; adding to or removing from it does not change Participants. Because
        ''' IsOverAged compares with today, a child can drop out of this list on the fifth birthday
        ''' without any edit.
        ''' </summary>
        Public ReadOnly Property CurrentParticipants As ClientList(Of cParticipant)
            Get
                Return New ClientList(Of cParticipant)(Participants.Where(Function(p) Not p.DeceasedIn AndAlso Not p.IsOverAged))
            End Get
        End Property

        ''' <summary>
        ''' Unlike CurrentParticipants this is the stored list itself, so changes made to it reach
        ''' the family.
        ''' </summary>
        Public ReadOnly Property CurrentParticipantsIncludingDeceasedAndOveraged As ClientList(Of cParticipant)
            Get
                Return Participants
            End Get
        End Property

        ''' <summary>
        ''' The reasons recorded since loading for which the family's alerts must be brought up
        ''' to date.
        ''' </summary>
        Public ReadOnly Property AlertUpdates As List(Of FamilyAlertUpdateData)
            Get
                ' Lazy creation also covers families made by the data contract serializer, which
                ' runs no constructor or field initializer.
                If _alertUpdates Is Nothing Then _alertUpdates = New List(Of FamilyAlertUpdateData)
                Return _alertUpdates
            End Get
        End Property

        ''' <summary>
        ''' True while a pregnancy record is new or changed since it was loaded or saved.
        ''' </summary>
        Public ReadOnly Property IsChanged As Boolean
            Get
                ' Only pregnancy records count: an edited interview, status or alert leaves this
                ' False. Each pregnancy's flags come from cPregnancy's setters, its infant list
                ' events and AcceptChanges.
                Return Participants.SelectMany(Function(p) p.cPregnancyList).Any(Function(p) p.isNew OrElse p.isChanged)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Links a pregnancy to an infant through the infant's family member ID (FmemId); ID is the
    ''' link's own key, and the pop-up gives each new link a fresh one.
    ''' </summary>
    <DataContract()> _
    Public Class cInfantBorn
        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property FmemId As Guid
        <DataMember()> Public Property BirthDate As Date
        <DataMember()> Public Property InfantFullName As String
    End Class

    ''' <summary>
    ''' A dated status; IsPendingStatus treats code T as closed, and a participant's current status
    ''' is the latest one already in effect.
    ''' </summary>
    <DataContract()> _
    Public Class cParticipantStatus
        <DataMember()> Public Property WICStatusCd As String
        <DataMember()> Public Property WICStatusDc As String
        <DataMember()> Public Property EffectiveDt As Date
    End Class

    ''' <summary>
    ''' Any of the dates may be missing; LatestCertification sorts by the start date, so
    ''' certifications without one come last.
    ''' </summary>
    <DataContract()> _
    Public Class cCertification
        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property CertificationStartDt As DateTimeOffset?
        <DataMember()> Public Property CertificationEndDt As DateTimeOffset?
        <DataMember()> Public Property CategoricalEligibilityEndDt As DateTimeOffset?
    End Class

    ''' <summary>
    ''' PregnancyBMIAfterpregnancy takes its height from the most recently collected entry that has
    ''' one, skipping entries without a height.
    ''' </summary>
    <DataContract()> _
    Public Class cAnthro
        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property CollectedDt As Date
        <DataMember()> Public Property HeightInches As Decimal?
        <DataMember()> Public Property InadequateWeightGainIn As Boolean?
        <DataMember()> Public Property ExcessiveWeightGainIn As Boolean?
    End Class

    ''' <summary>
    ''' An interview of the participant, with the risks it found.
    ''' </summary>
    <DataContract()> _
    Public MustInherit Class cInterview(Of TRisk)
        ''' <summary>
        ''' Created on first read, which also covers deserialized interviews that skip constructors;
        ''' it is not a data member.
        ''' </summary>
        Private _riskDeletedList As ClientList(Of TRisk)

        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property InterviewDt As Date
        ''' <summary>
        ''' The concrete interview types expose this same list object under their own property
        ''' names.
        ''' </summary>
        <DataMember()> Public Property RiskList As ClientList(Of TRisk)

        ''' <summary>
        ''' Risks taken off the interview since it was loaded.
        ''' </summary>
        Public ReadOnly Property RiskDeletedList As ClientList(Of TRisk)
            Get
                If _riskDeletedList Is Nothing Then _riskDeletedList = New ClientList(Of TRisk)
                Return _riskDeletedList
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A postpartum (breastfeeding or not breastfeeding) interview.
    ''' </summary>
    <DataContract()> _
    Public Class cInterviewPPBF
        Inherits cInterview(Of cPPBFInterviewRisk)

        <DataMember()> Public Property ComplicationsIn As Boolean?

        ''' <summary>
        ''' The same list object as RiskList, not a copy, so an add through either name shows in
        ''' both.
        ''' </summary>
        Public ReadOnly Property cPPBFInterviewRiskList As ClientList(Of cPPBFInterviewRisk)
            Get
                Return RiskList
            End Get
        End Property

        ''' <summary>
        ''' The same object as RiskDeletedList, created on first read through either name.
        ''' </summary>
        Public ReadOnly Property cPPBFInterviewRiskDeletedList As ClientList(Of cPPBFInterviewRisk)
            Get
                Return RiskDeletedList
            End Get
        End Property
    End Class

    <DataContract()> _
    Public Class cInterviewPregnant
        Inherits cInterview(Of cPregnantInterviewRisk)

        ''' <summary>
        ''' The same list object as RiskList, as in cInterviewPPBF.
        ''' </summary>
        Public ReadOnly Property cPregnantInterviewRiskList As ClientList(Of cPregnantInterviewRisk)
            Get
                Return RiskList
            End Get
        End Property

        Public ReadOnly Property cPregnantInterviewRiskDeletedList As ClientList(Of cPregnantInterviewRisk)
            Get
                Return RiskDeletedList
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A risk found at an interview; PRC_ID is the risk code's ID.
    ''' </summary>
    <DataContract()> _
    Public MustInherit Class cInterviewRisk
        ''' <summary>
        ''' Protected, so only the risk subclasses can build one; each construction draws a new ID.
        ''' Deserialized risks skip constructors and take their ID from the data.
        ''' </summary>
        Protected Sub New(ByVal isNew As Boolean, ByVal interviewId As Guid, ByVal riskId As Guid)
            ID = Guid.NewGuid()
            Me.isNew = isNew
            Me.InterviewID = interviewId
            PRC_ID = riskId
        End Sub

        ''' <summary>
        ''' Not a data member, so on a deserialized risk it stays False; only risks built with isNew
        ''' True count as new.
        ''' </summary>
        Public Property isNew As Boolean
        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property InterviewID As Guid
        <DataMember()> Public Property PRC_ID As Guid
    End Class

    <DataContract()> _
    Public Class cPPBFInterviewRisk
        Inherits cInterviewRisk

        ''' <summary>
        ''' Passes straight through; the data contract serializer needs no parameterless constructor
        ''' to create these.
        ''' </summary>
        Public Sub New(ByVal isNew As Boolean, ByVal interviewId As Guid, ByVal riskId As Guid)
            MyBase.New(isNew, interviewId, riskId)
        End Sub
    End Class

    <DataContract()> _
    Public Class cPregnantInterviewRisk
        Inherits cInterviewRisk

        Public Sub New(ByVal isNew As Boolean, ByVal interviewId As Guid, ByVal riskId As Guid)
            MyBase.New(isNew, interviewId, riskId)
        End Sub
    End Class

End Namespace
