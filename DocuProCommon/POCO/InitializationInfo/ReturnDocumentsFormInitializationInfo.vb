Namespace POCO.InitializationInfo

    ''' <summary>
    ''' Settings for the return documents form: assessor service choice and sign-in details, the
    ''' lists of departments and instrument groups, and related flags.
    ''' </summary>
    Public Class ReturnDocumentsFormInitializationInfo
        Public Property OverrideDaysRemaining As Integer
        ''' <summary>
        ''' Defaults to Eagle, value 0, when never set.
        ''' </summary>
        Public Property AssessorServiceType As Enums.AssessorServiceTypes
        Public Property IsAssesorServiceDefined As Boolean
        Public Property ControlState As String
        ''' <summary>
        ''' Departments and InstrumentGroups start as empty lists, not Nothing, unless they are
        ''' replaced.
        ''' </summary>
        Public Property Departments As New List(Of Lookups.StandardComboBoxItem)
        Public Property InstrumentGroups As New List(Of Lookups.StandardComboBoxItem)
        Public Property SendImagesToAssessor As Boolean
        Public Property SystemUserId As Integer
        Public Property AssessorServicePassword As String
        Public Property AssessorServiceUsername As String
        Public Property OrionSiteID As String
        Public Property OrionUserID As String
    End Class

End Namespace
