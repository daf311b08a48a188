' Stand-in for an outside health information exchange (HIE) server (not served by any registry): answers participant queries from the local data file HIEExchange.xml.
Imports System.Globalization
Imports System.IO
Imports System.Xml.Linq

Namespace HealthInformationExchange

    ''' <summary>Looks up a participant's pregnancy records held by an HIE server.</summary>
    Public Class HIEExchangeClient
        Private Shared ReadOnly Columns As String() = {"Source", "RecordDate", "ExpectedDeliveryDate", "LastMenstrualPeriod", "Provider"}
        Private ReadOnly _dataFile As String

        ''' <summary>A relative data file path is taken from the application's base directory.</summary>
        Public Sub New(ByVal dataFile As String)
            If String.IsNullOrEmpty(dataFile) Then Throw New ArgumentNullException("dataFile")
            _dataFile = If(Path.IsPathRooted(dataFile), dataFile, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dataFile))
        End Sub

        ''' <summary>Returns the records of the server that match the participant's name and birth date.</summary>
        Public Function Query(ByVal server As Byte, ByVal participantXml As String) As DataTable
            Dim participant As XElement = XElement.Parse(participantXml)
            If participant.Name.LocalName <> "Participant" Then
                Throw New ArgumentException("The request must be a single Participant element.", "participantXml")
            End If
            Dim firstName As String = Required(participant, "FirstName")
            Dim lastName As String = Required(participant, "LastName")
            Dim birthDate As Date = ParseDate(Required(participant, "BirthDate"))

            Dim table As New DataTable("HIE")
            For Each name As String In Columns
                table.Columns.Add(name, GetType(String))
            Next
            For Each record As XElement In XDocument.Load(_dataFile).Root.Elements("Record")
                If CStr(record.Attribute("Server")) = server.ToString(CultureInfo.InvariantCulture) AndAlso
                   String.Equals(CStr(record.Attribute("FirstName")), firstName, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(CStr(record.Attribute("LastName")), lastName, StringComparison.OrdinalIgnoreCase) AndAlso
                   ParseDate(CStr(record.Attribute("BirthDate"))) = birthDate Then
                    Dim row As DataRow = table.NewRow()
                    For Each name As String In Columns
                        Dim value As XAttribute = record.Attribute(name)
                        row(name) = If(value Is Nothing, CObj(DBNull.Value), value.Value)
                    Next
                    table.Rows.Add(row)
                End If
            Next
            Return table
        End Function

        Private Shared Function Required(ByVal element As XElement, ByVal name As String) As String
            Dim value As XAttribute = element.Attribute(name)
            If value Is Nothing OrElse value.Value.Trim() = "" Then
                Throw New ArgumentException("The Participant element has no " & name & " attribute.", "participantXml")
            End If
            Return value.Value.Trim()
        End Function

        Private Shared Function ParseDate(ByVal text As String) As Date
            Return Date.ParseExact(text, "yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function
    End Class

End Namespace
