Namespace Entities

    ''' <summary>
    ''' Stored document row; RecordDate, EPackageSequence and AccountId are nullable and may hold
    ''' Nothing.
    ''' </summary>
    Public Class DocumentEntity
        Public Property DocumentId As Int32
        Public Property DocumentNumber As String
        Public Property DepartmentId As Int32
        ''' <summary>
        ''' Book and Page are held as text, so they sort as strings: "10" comes before "9".
        ''' </summary>
        Public Property Book As String
        Public Property Page As String
        Public Property VolCert As String
        Public Property Pages As Int32
        Public Property RecordDate As Date?
        Public Property Notes As String
        Public Property UCCDescription As String
        Public Property FileNumber As String
        Public Property ReleasedBy As String
        ''' <summary>
        ''' EPackageNumber is text and EPackageSequence is a nullable integer; either may be left
        ''' unset.
        ''' </summary>
        Public Property EPackageNumber As String
        Public Property EPackageSequence As Int32?
        Public Property RecordingSource As String
        Public Property AccountId As Int32?
    End Class

End Namespace
