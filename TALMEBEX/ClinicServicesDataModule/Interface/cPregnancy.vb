Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace ClinicServicesDataModule.Interface.BusinessEntities

    ''' <summary>
    ''' A pregnancy record of a participant. Weights are stored in pounds; the Kg properties
    ''' convert. Any edit of a stored value sets isChanged; OriginalValues gives the values as
    ''' loaded or last saved.
    ''' </summary>
    <DataContract()> _
    Public Class cPregnancy
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Pounds per kilogram; the Kg properties multiply by this value or by its inverse.
        ''' </summary>
        Private Const LbsPerKg As Decimal = 2.20462D
        ''' <summary>
        ''' The expected delivery date is 40 weeks (280 days) after the last menstrual period.
        ''' </summary>
        Private Const GestationDays As Integer = 280

        ''' <summary>
        ''' Backing fields for the tracked data members; each is written only through SetField, so
        ''' every real change sets isChanged and raises PropertyChanged.
        ''' </summary>
        Private _expectedDeliveryDt As DateTimeOffset?
        Private _lastMenstrualPeriod As DateTimeOffset?
        Private _actualDeliveryDt As DateTimeOffset?
        Private _prePregnancy As Decimal?
        Private _weightGained As Decimal?
        ''' <summary>
        ''' A plain Boolean, so a record without the value reads as False rather than missing.
        ''' </summary>
        Private _multifetalIn As Boolean
        Private _expectedBabyNr As Integer?
        Private _actualBabyNr As Integer?
        Private _noLiveBirthIn As Boolean?
        ''' <summary>
        ''' Declared WithEvents, so assigning a new list moves the ListChanged handler to it, and
        ''' additions and removals on whichever list is current mark the record changed.
        ''' </summary>
        Private WithEvents _infantBornList As ClientList(Of cInfantBorn)
        ''' <summary>
        ''' Created on first read; it is not a data member, so it is never sent with the record.
        ''' </summary>
        Private _infantBornDeletedList As ClientList(Of cInfantBorn)
        ''' <summary>
        ''' Snapshot of data member values keyed by property name, filled by AcceptChanges; Nothing
        ''' until then.
        ''' </summary>
        Private _original As Dictionary(Of String, Object)

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
            ID = Guid.NewGuid()
            ' Assigned through the property so the WithEvents field is wired from the start;
            ' deserialization skips this constructor and sets the list through the same property.
            cInfantBornList = New ClientList(Of cInfantBorn)
        End Sub

        Public Sub New(ByVal isNew As Boolean, ByVal participantId As Guid)
            Me.New()
            Me.isNew = isNew
            Me.ParticipantID = participantId
            ' For a record created in the clinic, the effective and insert dates share one
            ' instant, and isChanged stays False until a value is edited.
            EffectiveDt = DateTimeOffset.Now
            InsertDt = EffectiveDt
        End Sub

#Region "Change tracking"

        ''' <summary>
        ''' Neither flag is a data member, so neither is sent with the record; AcceptChanges clears
        ''' both.
        ''' </summary>
        Public Property isNew As Boolean
        Public Property isChanged As Boolean

        ''' <summary>
        ''' The stored value of the named property as loaded or last saved; Nothing for a new
        ''' record.
        ''' </summary>
        Public Function OriginalValues(ByVal name As String) As Object
            Dim value As Object = Nothing
            ' An unknown name also yields Nothing, because TryGetValue leaves value unset.
            If _original IsNot Nothing Then _original.TryGetValue(name, value)
            Return value
        End Function

        ''' <summary>
        ''' The record now stands as saved: not new, not changed, its values the original ones.
        ''' </summary>
        Public Sub AcceptChanges()
            ' Reflection picks every public property carrying DataMember and reads its current
            ' value; for cInfantBornList the stored value is the list object itself, so it follows
            ' later additions and removals.
            _original = GetType(cPregnancy).GetProperties() _
                .Where(Function(p) p.IsDefined(GetType(DataMemberAttribute), False)) _
                .ToDictionary(Function(p) p.Name, Function(p) p.GetValue(Me, Nothing))
            isNew = False
            isChanged = False
        End Sub

        <OnDeserialized()> _
        Private Sub OnLoaded(ByVal context As StreamingContext)
            ' Deserialization fills the data members through their setters, and SetField marks the
            ' record changed for each one; accepting here makes a freshly loaded record read as
            ' unchanged, with its loaded values as the originals.
            AcceptChanges()
        End Sub

        Private Sub SetField(Of T)(ByRef field As T, ByVal value As T, <CallerMemberName()> Optional ByVal name As String = Nothing)
            ' Equal values, including two Nothing values, change nothing and raise no event, so
            ' setting the same value again does not mark the record changed.
            If Equals(field, value) Then Return
            field = value
            isChanged = True
            ' CallerMemberName supplies the calling property's name, so a change made through
            ' PrePregnancyKg is reported as PrePregnancy, not PrePregnancyKg.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
        End Sub

        Private Sub OnInfantBornListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs) Handles _infantBornList.ListChanged
            ' Only additions and removals mark the record changed; any other kind of list change
            ' leaves isChanged as it is.
            If e.ListChangedType = ListChangedType.ItemAdded OrElse e.ListChangedType = ListChangedType.ItemDeleted Then isChanged = True
        End Sub

#End Region

#Region "Stored values"

        ''' <summary>
        ''' These plain data members skip SetField, so editing them neither sets isChanged nor
        ''' raises PropertyChanged.
        ''' </summary>
        <DataMember()> Public Property ID As Guid
        <DataMember()> Public Property ParticipantID As Guid
        <DataMember()> Public Property EffectiveDt As DateTimeOffset
        <DataMember()> Public Property InsertDt As DateTimeOffset
        ''' <summary>
        ''' When the record was last saved, in UTC.
        ''' </summary>
        <DataMember()> Public Property ModifyDt As Date
        <DataMember()> Public Property ModifiedUserName As String
        <DataMember()> Public Property PrePregnancyBMI As Decimal?

        <DataMember()> _
        Public Property ExpectedDeliveryDt As DateTimeOffset?
            Get
                Return _expectedDeliveryDt
            End Get
            Set(ByVal value As DateTimeOffset?)
                SetField(_expectedDeliveryDt, value)
            End Set
        End Property

        <DataMember()> _
        Public Property LastMenstrualPeriod As DateTimeOffset?
            Get
                Return _lastMenstrualPeriod
            End Get
            Set(ByVal value As DateTimeOffset?)
                SetField(_lastMenstrualPeriod, value)
            End Set
        End Property

        <DataMember()> _
        Public Property ActualDeliveryDt As DateTimeOffset?
            Get
                Return _actualDeliveryDt
            End Get
            Set(ByVal value As DateTimeOffset?)
                SetField(_actualDeliveryDt, value)
            End Set
        End Property

        ''' <summary>
        ''' The pre-pregnancy weight in pounds.
        ''' </summary>
        <DataMember()> _
        Public Property PrePregnancy As Decimal?
            Get
                Return _prePregnancy
            End Get
            Set(ByVal value As Decimal?)
                SetField(_prePregnancy, value)
            End Set
        End Property

        ''' <summary>
        ''' The weight gained this pregnancy in pounds.
        ''' </summary>
        <DataMember()> _
        Public Property WeightGained As Decimal?
            Get
                Return _weightGained
            End Get
            Set(ByVal value As Decimal?)
                SetField(_weightGained, value)
            End Set
        End Property

        <DataMember()> _
        Public Property MultifetalIn As Boolean
            Get
                Return _multifetalIn
            End Get
            Set(ByVal value As Boolean)
                SetField(_multifetalIn, value)
            End Set
        End Property

        <DataMember()> _
        Public Property ExpectedBabyNr As Integer?
            Get
                Return _expectedBabyNr
            End Get
            Set(ByVal value As Integer?)
                SetField(_expectedBabyNr, value)
            End Set
        End Property

        <DataMember()> _
        Public Property ActualBabyNr As Integer?
            Get
                Return _actualBabyNr
            End Get
            Set(ByVal value As Integer?)
                SetField(_actualBabyNr, value)
            End Set
        End Property

        <DataMember()> _
        Public Property NoLiveBirthIn As Boolean?
            Get
                Return _noLiveBirthIn
            End Get
            Set(ByVal value As Boolean?)
                SetField(_noLiveBirthIn, value)
            End Set
        End Property

        <DataMember()> _
        Public Property cInfantBornList As ClientList(Of cInfantBorn)
            Get
                Return _infantBornList
            End Get
            Set(ByVal value As ClientList(Of cInfantBorn))
                ' Replacing the list does not itself set isChanged; only later additions or
                ' removals on the new list do.
                _infantBornList = value
            End Set
        End Property

#End Region

#Region "Derived values"

        ''' <summary>
        ''' Infants taken off the record since it was loaded.
        ''' </summary>
        Public ReadOnly Property cInfantBornDeletedList As ClientList(Of cInfantBorn)
            Get
                ' Lazy creation also covers deserialized records, which skip the constructor.
                If _infantBornDeletedList Is Nothing Then _infantBornDeletedList = New ClientList(Of cInfantBorn)
                Return _infantBornDeletedList
            End Get
        End Property

        Public ReadOnly Property ExpectedDeliveryDtAsSaved As DateTimeOffset?
            Get
                ' Reads the snapshot taken by AcceptChanges; Nothing for a record never loaded or
                ' saved, or one saved without a date.
                Return CType(OriginalValues("ExpectedDeliveryDt"), DateTimeOffset?)
            End Get
        End Property

        Public Property ExpectedDeliveryDtDate As Date?
            Get
                Return ExpectedDeliveryDt.GetDateOnly()
            End Get
            Set(ByVal value As Date?)
                ' Compared as dates first, so setting the same day keeps the stored time and
                ' offset and does not mark the record changed; a different day is stored as local
                ' midnight through ToOffset.
                If Not Nullable.Equals(value, ExpectedDeliveryDtDate) Then ExpectedDeliveryDt = ToOffset(value)
            End Set
        End Property

        Public Property LastMenstrualPeriodDate As Date?
            Get
                Return LastMenstrualPeriod.GetDateOnly()
            End Get
            Set(ByVal value As Date?)
                ' Uses the same date-only comparison as ExpectedDeliveryDtDate.
                If Not Nullable.Equals(value, LastMenstrualPeriodDate) Then LastMenstrualPeriod = ToOffset(value)
            End Set
        End Property

        Public Property ActualDeliveryDtDate As Date?
            Get
                Return ActualDeliveryDt.GetDateOnly()
            End Get
            Set(ByVal value As Date?)
                ' Uses the same date-only comparison as ExpectedDeliveryDtDate.
                If Not Nullable.Equals(value, ActualDeliveryDtDate) Then ActualDeliveryDt = ToOffset(value)
            End Set
        End Property

        Public Property PrepregnancyWtLB As Decimal?
            Get
                Return PrePregnancy
            End Get
            Set(ByVal value As Decimal?)
                ' A pound-named alias that writes PrePregnancy, so the change is tracked.
                PrePregnancy = value
            End Set
        End Property

        Public Property PrePregnancyKg As Decimal?
            Get
                ' Rounded to one decimal. Worked case: 150 lbs × 1/2.20462 = 68.04, shown as 68.0
                ' kg.
                Return Convert(PrePregnancy, 1 / LbsPerKg)
            End Get
            Set(ByVal value As Decimal?)
                ' Writing back the value the getter shows is ignored; without this check, 68.0 kg
                ' would be stored as 68.0 × 2.20462 = 149.9 lbs instead of the existing 150.
                If Not Nullable.Equals(value, PrePregnancyKg) Then PrePregnancy = Convert(value, LbsPerKg)
            End Set
        End Property

        Public Property WeightGain As Decimal?
            Get
                Return WeightGained
            End Get
            Set(ByVal value As Decimal?)
                ' A second alias of WeightGained, tracked like the stored property.
                WeightGained = value
            End Set
        End Property

        Public Property WeightGainedKg As Decimal?
            Get
                Return Convert(WeightGained, 1 / LbsPerKg)
            End Get
            Set(ByVal value As Decimal?)
                ' Uses the same rounding and write-back check as PrePregnancyKg.
                If Not Nullable.Equals(value, WeightGainedKg) Then WeightGained = Convert(value, LbsPerKg)
            End Set
        End Property

        Public ReadOnly Property ShortDate As String
            Get
                ' Formats the date in EffectiveDt's own offset; each slash becomes the current
                ' culture's date separator.
                Return EffectiveDt.ToString("MM/dd/yyyy")
            End Get
        End Property

        Public ReadOnly Property ModifiedDate As String
            Get
                ' Date.MinValue means the record was never saved, so it shows as blank.
                If ModifyDt = Date.MinValue Then Return String.Empty
                ' Shown as stored, in UTC; LocalModifiedDate converts it.
                Return ModifyDt.ToString("MM/dd/yyyy hh:mm tt")
            End Get
        End Property

        Public ReadOnly Property LocalModifiedDate As String
            Get
                If ModifyDt = Date.MinValue Then Return String.Empty
                ' ToLocalTime treats a value of unspecified kind as UTC, the form in which
                ' ModifyDt is kept.
                Return ModifyDt.ToLocalTime().ToString("MM/dd/yyyy hh:mm tt")
            End Get
        End Property

        ''' <summary>
        ''' Weeks of gestation as last computed for this record (not stored).
        ''' </summary>
        Public Property WeeksGestation As Integer?

        Public ReadOnly Property WeeksGestationStr As String
            Get
                ' Blank until a caller assigns WeeksGestation; CalcWksGestation returns its count
                ' without storing it here.
                If WeeksGestation Is Nothing Then Return String.Empty
                Return WeeksGestation.Value.ToString()
            End Get
        End Property

        ''' <summary>
        ''' Whole weeks from the last menstrual period to the birth of the given infant, else to
        ''' the actual delivery date, else to today. Nothing without a last menstrual period or
        ''' when that period lies after the end.
        ''' </summary>
        Public Function CalcWksGestation(ByVal infant As cParticipant) As Integer?
            ' Without a menstrual date there is no starting point to count from.
            If LastMenstrualPeriod Is Nothing Then Return Nothing
            Dim endDate As Date = Today
            ' The infant's birth date takes priority over the record's actual delivery date, which
            ' takes priority over today.
            If infant IsNot Nothing Then
                endDate = infant.BirthDt.Date
            ElseIf ActualDeliveryDt IsNot Nothing Then
                endDate = ActualDeliveryDtDate.Value
            End If
            ' Worked case: a birth 273 days after the menstrual date gives 273 \ 7 = 39 weeks; 279
            ' days also gives 39, because integer division drops the remainder.
            Dim days As Integer = (endDate - LastMenstrualPeriodDate.Value).Days
            ' An end before the start, such as a menstrual date later than today, gives Nothing
            ' rather than negative weeks.
            If days < 0 Then Return Nothing
            Return days \ 7
        End Function

        Public Function ComputeExpDelDate() As DateTimeOffset?
            If LastMenstrualPeriod Is Nothing Then Return Nothing
            ' Returns the date without storing it. Worked case: 280 days after the menstrual date
            ' is exactly 40 weeks later.
            Return ToOffset(LastMenstrualPeriodDate.Value.AddDays(GestationDays))
        End Function

        Public Function ComputeLastMenstDate() As DateTimeOffset?
            If ExpectedDeliveryDt Is Nothing Then Return Nothing
            ' The inverse of ComputeExpDelDate, counting 280 days back; it also returns the date
            ' without storing it.
            Return ToOffset(ExpectedDeliveryDtDate.Value.AddDays(-GestationDays))
        End Function

        ''' <summary>
        ''' Local midnight of the date.
        ''' </summary>
        Private Shared Function ToOffset(ByVal value As Date?) As DateTimeOffset?
            If value Is Nothing Then Return Nothing
            ' A DateTimeOffset built from a date of local or unspecified kind takes the local
            ' zone's offset for that date, while a UTC date gets offset zero.
            Return New DateTimeOffset(value.Value.Date)
        End Function

        Private Shared Function Convert(ByVal value As Decimal?, ByVal factor As Decimal) As Decimal?
            If value Is Nothing Then Return Nothing
            ' Math.Round on Decimal rounds halves to even by default, so 0.25 becomes 0.2 and 0.35
            ' becomes 0.4.
            Return Math.Round(value.Value * factor, 1)
        End Function

#End Region

    End Class

End Namespace
