' Stand-in for the ObjectBuilder library's CreateNew attribute (not served by any registry): marks a property that WorkItem.BuildNew fills with a newly built object.
Namespace Microsoft.Practices.ObjectBuilder

    ''' <summary>Marks a property that gets a new object of its type, built through the WorkItem.</summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class CreateNewAttribute
        Inherits Attribute
    End Class

End Namespace
