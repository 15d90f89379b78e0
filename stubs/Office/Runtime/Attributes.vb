' Stand-in for the VSTO runtime attributes (Microsoft.VisualStudio.Tools.Applications.Runtime).
Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    ''' <summary>Marks the host item class that the runtime creates for the document.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(aIndex As Integer)
            Index = aIndex
        End Sub

        Public ReadOnly Property Index As Integer
    End Class

    ''' <summary>Marks a public property whose value is saved with the document.</summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field)>
    Public NotInheritable Class CachedAttribute
        Inherits Attribute
    End Class

End Namespace
