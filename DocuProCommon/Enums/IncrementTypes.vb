Namespace Enums

    ''' <summary>
    ''' How far an auto book's number steps when it rolls over to a new book.
    ''' </summary>
    Public Enum IncrementTypes
        ByOne = 1
        ByTwo = 2
        ByTen = 10
    End Enum

End Namespace
