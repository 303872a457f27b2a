Namespace Enums

    ''' <summary>
    ''' How a full name string is written.
    ''' </summary>
    Public Enum NameFormats
        ''' <summary>"John Q Public Jr"</summary>
        FirstMiddleLastSuffix
        ''' <summary>"Public, John Q Jr"</summary>
        LastCommaFirstMiddleSuffix
    End Enum

End Namespace
