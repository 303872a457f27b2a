Namespace Entities

    ''' <summary>
    ''' Link row pairing a document with an instrument, with its own id.
    ''' </summary>
    Public Class DocumentInstrumentEntity
        Public Property DocumentInstrumentId As Int32
        Public Property DocumentId As Int32
        Public Property InstrumentId As Int32
    End Class

End Namespace
