''' <summary>
''' Kinds of value a converted data item can hold.
''' </summary>
Public Enum ConvertedDataType
    [String]
    [Date]
    [Numeric]
    [Null]
End Enum
