Namespace Global.ConversionStorage

    ''' <summary>
    ''' One raw source value on its way to a text cleaner, tagged with the name the cleaner reads it
    ''' by. SingleValue holds text even for Numeric and Date fields.
    ''' </summary>
    Public Class DirtyFieldData
        Public Property DataType As IxneVan.ConvertedDataType
        Public Property FieldName As String
        Public Property SingleValue As String
    End Class

End Namespace
