Namespace POCO

    ''' <summary>
    ''' Filled by GetRecordingVolumeBySourceChartData, one row per recording source with its
    ''' document count.
    ''' </summary>
    Public Class RecordingVolumeBySourceDataPoint
        Public Property RecordingSource As String
        Public Property DocumentCount As Int32
    End Class

End Namespace
