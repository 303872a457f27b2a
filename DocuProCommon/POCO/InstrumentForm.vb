Namespace POCO

    ''' <summary>
    ''' A report form of an instrument; when ReportType is unset it holds 0, which names no report.
    ''' </summary>
    Public Class InstrumentForm
        Public Property InstrumentFormId As Integer
        Public Property InstrumentId As Integer
        Public Property FormName As String
        Public Property ReportType As Enums.ReportTypes
    End Class

End Namespace
