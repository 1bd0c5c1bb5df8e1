Imports ConversionStorage

Public Class ConversionTests

    ''' <summary>
    ''' Builds one raw field for a cleaner; the type defaults to String, so only date and numeric
    ''' fields pass a third argument.
    ''' </summary>
    Private Shared Function Field(ByVal name As String, ByVal value As String, Optional ByVal type As Global.IxneVan.ConvertedDataType = Global.IxneVan.ConvertedDataType.String) As DirtyFieldData
        Return New DirtyFieldData With {.FieldName = name, .SingleValue = value, .DataType = type}
    End Function

    <Fact>
    Public Sub SqlSafeDoublesSingleQuotes()
        ' Both the apostrophe inside the name and the trailing one are doubled.
        Assert.Equal("O''Brien''s", Global.IxneVan.SqlSafe("O'Brien's"))
        ' SqlSafe appends "" before replacing, so Nothing comes back as an empty string rather
        ' than failing.
        Assert.Equal("", Global.IxneVan.SqlSafe(Nothing))
    End Sub

    <Fact>
    Public Sub DocumentCleanerParsesDatesAndNumbersAndLeavesMissingFieldsEmpty()
        ' The time of day is part of the expected value, so a cleaner that kept only the date
        ' would fail the check on RecordDateTime.
        Dim recorded As New Date(2004, 3, 15, 21, 30, 0)
        Dim doc = DocumentTextCleaner.Clean(New List(Of DirtyFieldData) From {
            Field("DocNumber", "  A12 "),
            Field("RecordDate", recorded.ToString(), Global.IxneVan.ConvertedDataType.Date),
            Field("DocumentDate", "", Global.IxneVan.ConvertedDataType.Date),
            Field("ReturnDate", "not a date", Global.IxneVan.ConvertedDataType.Date),
            Field("Consideration", CStr(1250.5D), Global.IxneVan.ConvertedDataType.Numeric),
            Field("UserID", "7", Global.IxneVan.ConvertedDataType.Numeric)})

        Assert.Equal("A12", doc.DocNumber)
        Assert.Equal(recorded, doc.RecordDateTime.Value)
        Assert.Null(doc.DocDate)
        Assert.Null(doc.ReturnDate)
        Assert.Equal(1250.5D, doc.Consideration)
        Assert.Equal(7, doc.UserID)
        ' Notes is never supplied, yet the cleaned document is expected to hold "" rather than
        ' Nothing.
        Assert.Equal("", doc.Notes)
    End Sub

    <Fact>
    Public Sub InstrumentCleanerGivesEmptyNameForBlankName()
        Dim instrument = InstrumentTextCleaner.Clean(New List(Of DirtyFieldData) From {
            Field("InstrumentName", "   "), Field("InstrumentCode", " WD ")})

        ' A name of only spaces is trimmed to "".
        Assert.Equal("", instrument.InstName)
        Assert.Equal("WD", instrument.InstCode)
    End Sub

    <Fact>
    Public Sub PartyCleanerReadsTypeAndSortOrderFromText()
        Dim party = PartyTextCleaner.Clean(New List(Of DirtyFieldData) From {
            Field("PartyName", "SMITH JOHN "), Field("SortOrder", "3"), Field("PartyType", "2")})

        Assert.Equal("SMITH JOHN", party.PartyName)
        Assert.Equal(2, party.PartyType)
        Assert.Equal(3, party.SortOrder)
    End Sub

    <Fact>
    Public Sub MarriageLicenseApplicantsAreRelatedOnlyWhenHowRelatedIsGiven()
        Dim related = MarriageLicenseTextCleaner.Clean(New List(Of DirtyFieldData) From {
            Field("DocNumber", "ML1"), Field("HowRelated", "Cousins"), Field("CeremonyCounty", "Kent")})
        ' An empty HowRelated is what marks the applicants as unrelated.
        Dim unrelated = MarriageLicenseTextCleaner.Clean(New List(Of DirtyFieldData) From {Field("HowRelated", "")})

        Assert.True(related.AreApplicantsRelated)
        ' The ceremony county fills IssuedByCounty, and the DocNumber fills LicenseNumber.
        Assert.Equal("Kent", related.IssuedByCounty)
        Assert.Equal("ML1", related.LicenseNumber)
        Assert.False(unrelated.AreApplicantsRelated)
    End Sub

    <Fact>
    Public Sub MarriagePartyFelonIndicatorIsYesOrNo()
        Dim felon = MarriagePartyTextCleaner.Clean(New List(Of DirtyFieldData) From {
            Field("HasFelonyConviction", "Y"), Field("FelonyLocation", "Ohio"), Field("EndReason", "Death"), Field("Type", "2")})
        ' "N" is expected to read as False, just as "Y" reads as True above.
        Dim notFelon = MarriagePartyTextCleaner.Clean(New List(Of DirtyFieldData) From {Field("HasFelonyConviction", "N")})

        Assert.True(felon.HasFelonyConviction)
        Assert.Equal("Ohio", felon.FelonlyLocation)
        Assert.Equal("Death", felon.PreviousEndReason)
        Assert.Equal(2, felon.PartyType)
        Assert.False(notFelon.HasFelonyConviction)
    End Sub

End Class
