Imports System.Runtime.CompilerServices

Namespace Infrastructure.Interface

    Public Module WICExtensions

        ''' <summary>
        ''' Compares two codes without regard to case or surrounding blanks; Nothing equals only
        ''' Nothing.
        ''' </summary>
        <Extension()> _
        Public Function IsEqual(ByVal value As String, ByVal other As String) As Boolean
            If value Is Nothing OrElse other Is Nothing Then Return value Is other
            Return String.Equals(value.Trim(), other.Trim(), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' The date part of the value, Nothing for Nothing.
        ''' </summary>
        <Extension()> _
        Public Function GetDateOnly(ByVal value As DateTimeOffset?) As Date?
            If value Is Nothing Then Return Nothing
            Return value.Value.Date
        End Function

        ''' <summary>
        ''' The value's date and time as written, without its offset; Nothing for Nothing.
        ''' </summary>
        <Extension()> _
        Public Function GetDateTime(ByVal value As DateTimeOffset?) As Date?
            If value Is Nothing Then Return Nothing
            Return value.Value.DateTime
        End Function

        ''' <summary>
        ''' True when both values are Nothing or fall on the same date.
        ''' </summary>
        <Extension()> _
        Public Function NullableDTOConvertAndEquals(ByVal value As DateTimeOffset?, ByVal other As DateTimeOffset?) As Boolean
            Return Nullable.Equals(value.GetDateOnly(), other.GetDateOnly())
        End Function

    End Module

End Namespace
