Namespace Core.Attributes

    ''' <summary>
    ''' Marks a member that code coverage leaves out, with the reason.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method Or AttributeTargets.Property Or AttributeTargets.Class)>
    Public NotInheritable Class ExcludeFromCodeCoverageAttribute
        Inherits Attribute

        Public Sub New(reason As Enums.ExcludeFromCodeCoverageReasons)
            Me.Reason = reason
        End Sub

        Public ReadOnly Property Reason As Enums.ExcludeFromCodeCoverageReasons
    End Class

End Namespace
