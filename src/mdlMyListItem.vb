''' <summary>
''' Declares an enum whose two values are One and Any.
''' </summary>
Module mdlMyListItem
    Enum enmSelectOption
        One
        Any
    End Enum

End Module
