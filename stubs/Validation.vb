' Stand-in for the Enterprise Library Validation Application Block (not served by any registry): runs a type's self-validation methods and collects their results.
Imports System.Reflection
Imports System.Runtime.ExceptionServices

Namespace Microsoft.Practices.EnterpriseLibrary.Validation

    ''' <summary>One validation failure.</summary>
    Public Class ValidationResult
        Private ReadOnly _message As String

        Public Sub New(ByVal message As String)
            _message = message
        End Sub

        Public ReadOnly Property Message() As String
            Get
                Return _message
            End Get
        End Property
    End Class

    ''' <summary>The failures found by one validation run.</summary>
    Public Class ValidationResults
        Implements IEnumerable(Of ValidationResult)
        Private ReadOnly _results As New List(Of ValidationResult)()

        Public Sub AddResult(ByVal result As ValidationResult)
            _results.Add(result)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ValidationResult) Implements IEnumerable(Of ValidationResult).GetEnumerator
            Return _results.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _results.GetEnumerator()
        End Function
    End Class

    ''' <summary>Marks an instance method Sub X(ByVal results As ValidationResults) holding a type's validation rules.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class SelfValidationAttribute
        Inherits Attribute
    End Class

    ''' <summary>Entry point of validation.</summary>
    Public NotInheritable Class Validation
        Private Sub New()
        End Sub

        ''' <summary>Calls every self-validation method of the target (base class rules first) and returns the results.</summary>
        Public Shared Function Validate(ByVal target As Object) As ValidationResults
            Dim results As New ValidationResults()
            If target Is Nothing Then Return results
            Dim hierarchy As New List(Of Type)()
            Dim t As Type = target.GetType()
            While t IsNot Nothing
                hierarchy.Insert(0, t)
                t = t.BaseType
            End While
            Dim seen As New HashSet(Of MethodInfo)()
            Dim flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly
            For Each type As Type In hierarchy
                For Each method As MethodInfo In type.GetMethods(flags)
                    If Not Attribute.IsDefined(method, GetType(SelfValidationAttribute), True) Then Continue For
                    ' An override and the method it overrides are one rule; the call dispatches to the override.
                    If Not seen.Add(method.GetBaseDefinition()) Then Continue For
                    Dim params As ParameterInfo() = method.GetParameters()
                    If params.Length <> 1 OrElse params(0).ParameterType IsNot GetType(ValidationResults) Then
                        Throw New InvalidOperationException("Self-validation method " & type.FullName & "." & method.Name &
                                                            " must take a single ValidationResults parameter.")
                    End If
                    Try
                        method.Invoke(target, New Object() {results})
                    Catch ex As TargetInvocationException When ex.InnerException IsNot Nothing
                        ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                    End Try
                Next
            Next
            Return results
        End Function
    End Class

End Namespace
