Namespace OptionsForms.InitializationInfo

    ''' <summary>
    ''' Data for the instrument options form: for each of the three ReportTypes, a list of format
    ''' choices and the selected value, which is 0 when unset.
    ''' </summary>
    Public Class InstrumentOptionsInitializationInfo
        Public Property CPLRenewalFormatOptions As List(Of POCO.Lookups.StandardComboBoxItem)
        Public Property SelectedCPLRenewalFormat As Integer
        Public Property BusinessRegistrationRenewalFormatOptions As List(Of POCO.Lookups.StandardComboBoxItem)
        Public Property SelectedBusinessRegistrationRenewalFormat As Integer
        Public Property BusinessRegistrationFormFormatOptions As List(Of POCO.Lookups.StandardComboBoxItem)
        Public Property SelectedBusinessRegistrationFormFormat As Integer
    End Class

End Namespace
