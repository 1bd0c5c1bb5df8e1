Imports System.Globalization

Namespace Global.ConversionStorage

    ''' <summary>
    ''' Reads the dirty fields by FieldName. A missing field reads as empty text, no date and 0.
    ''' </summary>
    Friend NotInheritable Class CleanerFields

        ''' <summary>
        ''' Find returns the first item whose FieldName equals name, so a duplicate field is ignored
        ''' after the first. VB's Trim gives an empty string for a Nothing SingleValue as well as
        ''' for whitespace.
        ''' </summary>
        Public Shared Function Text(ByVal fields As List(Of DirtyFieldData), ByVal name As String) As String
            Dim field As DirtyFieldData = fields.Find(Function(f) f.FieldName = name)
            ' The empty string a missing field gives is what makes DateOf return Nothing and
            ' Number return 0 for it.
            If field Is Nothing Then Return String.Empty
            Return Trim(field.SingleValue)
        End Function

        ''' <summary>
        ''' The field parsed as a date in the current culture, or Nothing when it is empty or no date.
        ''' </summary>
        Public Shared Function DateOf(ByVal fields As List(Of DirtyFieldData), ByVal name As String) As Nullable(Of Date)
            Dim value As Date
            ' Text such as 3/4/2001 9:30 PM is 4 March in a month-first culture and 3 April in a
            ' day-first one, at 21:30 in both. An empty string fails and gives Nothing.
            If Date.TryParse(Text(fields, name), CultureInfo.CurrentCulture, DateTimeStyles.None, value) Then Return value
            ' Because the return type is Nullable, Return Nothing gives no value rather than the
            ' default date.
            Return Nothing
        End Function

        ''' <summary>
        ''' The field parsed as a number in the current culture, or 0 when it is empty or no number.
        ''' </summary>
        Public Shared Function Number(ByVal fields As List(Of DirtyFieldData), ByVal name As String) As Decimal
            Dim value As Decimal
            ' The Boolean result is ignored because TryParse leaves value at 0 on failure.
            ' NumberStyles.Number accepts signs, a decimal point and group separators but no
            ' currency symbol, so in a culture with a decimal point and comma separators 1,250.50
            ' gives 1250.50 and $5 gives 0.
            Decimal.TryParse(Text(fields, name), NumberStyles.Number, CultureInfo.CurrentCulture, value)
            Return value
        End Function

    End Class

    ''' <summary>
    ''' Holds the instrument name and code after trimming. Both are empty strings, never Nothing,
    ''' when the field is missing.
    ''' </summary>
    Public Class CleanedUpInstrument
        Public Property InstName As String
        Public Property InstCode As String
    End Class

    Public Class InstrumentTextCleaner
        Public Shared Function Clean(ByVal fields As List(Of DirtyFieldData)) As CleanedUpInstrument
            ' InstName is empty unless an InstrumentName field is given, so a caller that supplies
            ' only InstrumentCode gets an empty name.
            Return New CleanedUpInstrument With {
                .InstName = CleanerFields.Text(fields, "InstrumentName"),
                .InstCode = CleanerFields.Text(fields, "InstrumentCode")}
        End Function
    End Class

    ''' <summary>
    ''' The three dates are Nullable, so a missing or unparsable date stays Nothing instead of a
    ''' default. The text properties are empty strings, never Nothing.
    ''' </summary>
    Public Class CleanedUpDocument
        Public Property DocNumber As String
        Public Property DocDate As Nullable(Of Date)
        Public Property RecordDateTime As Nullable(Of Date)
        Public Property ReturnDate As Nullable(Of Date)
        Public Property UserID As Integer
        Public Property Consideration As Decimal
        Public Property Notes As String
        Public Property ReturnTo As String
        Public Property ReturnAdd1 As String
        Public Property ReturnAdd2 As String
        Public Property ReturnCity As String
        Public Property ReturnZip As String
    End Class

    Public Class DocumentTextCleaner
        ''' <summary>
        ''' CInt rounds the decimal to the nearest whole number, with ties going to the even one, so
        ''' a UserID of 2.5 gives 2 and 3.5 gives 4. A value outside the Integer range throws
        ''' OverflowException. Consideration keeps its fraction.
        ''' </summary>
        Public Shared Function Clean(ByVal fields As List(Of DirtyFieldData)) As CleanedUpDocument
            Return New CleanedUpDocument With {
                .DocNumber = CleanerFields.Text(fields, "DocNumber"),
                .DocDate = CleanerFields.DateOf(fields, "DocumentDate"),
                .RecordDateTime = CleanerFields.DateOf(fields, "RecordDate"),
                .ReturnDate = CleanerFields.DateOf(fields, "ReturnDate"),
                .UserID = CInt(CleanerFields.Number(fields, "UserID")),
                .Consideration = CleanerFields.Number(fields, "Consideration"),
                .Notes = CleanerFields.Text(fields, "Notes"),
                .ReturnTo = CleanerFields.Text(fields, "ReturnTo"),
                .ReturnAdd1 = CleanerFields.Text(fields, "ReturnAdd1"),
                .ReturnAdd2 = CleanerFields.Text(fields, "ReturnAdd2"),
                .ReturnCity = CleanerFields.Text(fields, "ReturnCity"),
                .ReturnZip = CleanerFields.Text(fields, "ReturnZip")}
        End Function
    End Class

    Public Class CleanedUpParty
        Public Property PartyName As String
        Public Property PartyType As Integer
        Public Property SortOrder As Integer
    End Class

    Public Class PartyTextCleaner
        ''' <summary>
        ''' PartyType and SortOrder round the same way through CInt, and a missing or non-numeric
        ''' value gives 0.
        ''' </summary>
        Public Shared Function Clean(ByVal fields As List(Of DirtyFieldData)) As CleanedUpParty
            Return New CleanedUpParty With {
                .PartyName = CleanerFields.Text(fields, "PartyName"),
                .PartyType = CInt(CleanerFields.Number(fields, "PartyType")),
                .SortOrder = CInt(CleanerFields.Number(fields, "SortOrder"))}
        End Function
    End Class

    ''' <summary>
    ''' Every text property is trimmed and empty when absent. The three dates are Nothing when
    ''' absent or unparsable.
    ''' </summary>
    Public Class CleanedUpMarriageLicense
        Public Property LicenseNumber As String
        Public Property ApplicationDate As Nullable(Of Date)
        Public Property MarriageDate As Nullable(Of Date)
        Public Property RecordedDate As Nullable(Of Date)
        Public Property IssuedByCounty As String
        Public Property CeremonyType As String
        Public Property HowRelated As String
        Public Property AreApplicantsRelated As Boolean
        Public Property CeremonyCity As String
        Public Property CeremonyState As String
        Public Property ResidenceStreet As String
        Public Property ResidenceCity As String
        Public Property ResidenceState As String
        Public Property ResidenceZip As String
    End Class

    Public Class MarriageLicenseTextCleaner
        ''' <summary>
        ''' The applicants count as related whenever a relationship is given.
        ''' </summary>
        Public Shared Function Clean(ByVal fields As List(Of DirtyFieldData)) As CleanedUpMarriageLicense
            ' Reading HowRelated once makes the flag and the text agree. A value of only spaces is
            ' trimmed to empty and so counts as not related.
            Dim howRelated As String = CleanerFields.Text(fields, "HowRelated")
            ' Two properties read fields under other names: LicenseNumber comes from DocNumber and
            ' IssuedByCounty from CeremonyCounty, so a field named IssuedByCounty is not read.
            Return New CleanedUpMarriageLicense With {
                .LicenseNumber = CleanerFields.Text(fields, "DocNumber"),
                .ApplicationDate = CleanerFields.DateOf(fields, "ApplicationDate"),
                .MarriageDate = CleanerFields.DateOf(fields, "MarriageDate"),
                .RecordedDate = CleanerFields.DateOf(fields, "RecordedDate"),
                .IssuedByCounty = CleanerFields.Text(fields, "CeremonyCounty"),
                .CeremonyType = CleanerFields.Text(fields, "CeremonyType"),
                .HowRelated = howRelated,
                .AreApplicantsRelated = Not String.IsNullOrEmpty(howRelated),
                .CeremonyCity = CleanerFields.Text(fields, "CeremonyCity"),
                .CeremonyState = CleanerFields.Text(fields, "CeremonyState"),
                .ResidenceStreet = CleanerFields.Text(fields, "ResidenceStreet"),
                .ResidenceCity = CleanerFields.Text(fields, "ResidenceCity"),
                .ResidenceState = CleanerFields.Text(fields, "ResidenceState"),
                .ResidenceZip = CleanerFields.Text(fields, "ResidenceZip")}
        End Function
    End Class

    ''' <summary>
    ''' Race and PreviousEndReason keep the source text as given. The Prev and Alt name parts are
    ''' held separately, and each is empty when absent.
    ''' </summary>
    Public Class CleanedUpMarriageParty
        Public Property PartyType As Integer
        Public Property County As String
        Public Property BirthPlace As String
        Public Property Race As String
        Public Property MarriageCount As Integer
        Public Property DateEnded As Nullable(Of Date)
        Public Property PreviousEndReason As String
        Public Property PreviousMarriageLocation As String
        Public Property PrevLastName As String
        Public Property PrevFirstName As String
        Public Property PrevMiddleName As String
        Public Property AltLastName As String
        Public Property AltFirstName As String
        Public Property AltMiddleName As String
        Public Property HasFelonyConviction As Boolean
        Public Property FelonlyLocation As String
    End Class

    Public Class MarriagePartyTextCleaner
        ''' <summary>
        ''' HasFelonyConviction is set by a Y in the felon indicator, in either case.
        ''' </summary>
        Public Shared Function Clean(ByVal fields As List(Of DirtyFieldData)) As CleanedUpMarriageParty
            ' PartyType comes from a field named Type, and County from ResidenceCounty. The felony
            ' test compares the trimmed, upper-cased text with Y, so y and " Y " set it, while Yes
            ' or N leave it False.
            Return New CleanedUpMarriageParty With {
                .PartyType = CInt(CleanerFields.Number(fields, "Type")),
                .County = CleanerFields.Text(fields, "ResidenceCounty"),
                .BirthPlace = CleanerFields.Text(fields, "BirthPlace"),
                .Race = CleanerFields.Text(fields, "Race"),
                .MarriageCount = CInt(CleanerFields.Number(fields, "MarriageCount")),
                .DateEnded = CleanerFields.DateOf(fields, "DateEnded"),
                .PreviousEndReason = CleanerFields.Text(fields, "EndReason"),
                .PreviousMarriageLocation = CleanerFields.Text(fields, "PreviousMarriageLocation"),
                .PrevLastName = CleanerFields.Text(fields, "PreviousLastName"),
                .PrevFirstName = CleanerFields.Text(fields, "PreviousFirstName"),
                .PrevMiddleName = CleanerFields.Text(fields, "PreviousMiddleName"),
                .AltLastName = CleanerFields.Text(fields, "AltLastName"),
                .AltFirstName = CleanerFields.Text(fields, "AltFirstName"),
                .AltMiddleName = CleanerFields.Text(fields, "AltMiddleName"),
                .HasFelonyConviction = UCase(CleanerFields.Text(fields, "HasFelonyConviction")) = "Y",
                .FelonlyLocation = CleanerFields.Text(fields, "FelonyLocation")}
        End Function
    End Class

End Namespace
