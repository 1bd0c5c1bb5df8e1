' Copies marriage license records from an OLE DB source database into a SQL Server destination,
' one source row per license. ConvertMarriageLicenses reads a joined row for each document and
' packs its columns into lists of DirtyFieldData, keyed by field name and tagged with a data type.
' MarriageLicenseTextCleaner and MarriagePartyTextCleaner turn those lists into typed values. The
' license is stored first and its new identity is read back. That identity ties the bride and
' groom parties, the witnesses and the official to the license, and each party's own identity is
' read back in the same way before its parents are inserted. Race and previous-marriage end-reason
' lookup rows are added to the destination whenever a value has no ID there yet.
Imports ConversionStorage


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "AUX"

    ''' <summary>
    ''' Both connections must already be open, because the reader and the scalar and non-query calls
    ''' run on them directly. conSrc serves the main row reader and the per-document parent queries,
    ''' and conDest takes every insert and ID lookup written here. The identity reads on conDest
    ''' only line up with the rows that ConversionStorage stores when both point at the same
    ''' destination database.
    ''' </summary>
    Public Sub ConvertMarriageLicenses(ByVal conSrc As System.Data.OleDb.OleDbConnection, ByVal conDest As SqlClient.SqlConnection)
        ' myCommand0 drives the main reader over the joined license rows, and myCommandW runs the
        ' smaller parent queries on the same source connection while that reader is still open.
        Dim myCommand0 As New System.Data.OleDb.OleDbCommand
        Dim myCommandW As New System.Data.OleDb.OleDbCommand
        ' The one destination command is reused for every statement below, so its CommandText is
        ' overwritten right before each ExecuteScalar or ExecuteNonQuery.
        Dim myCommand As New SqlClient.SqlCommand
        ' The adapter is pointed at myCommandW again before each Fill, after that command's text
        ' has been changed to the next parent query.
        Dim da0 As New System.Data.OleDb.OleDbDataAdapter
        Dim myReader As System.Data.OleDb.OleDbDataReader
        Dim dt0 As New DataTable

        myCommand0.Connection = conSrc
        myCommandW.Connection = conSrc
        myCommand.Connection = conDest

        ' The LEFT JOINs keep every VS_Marriage_Custom row, even one with no match in VS_Marriage
        ' or DOC. In that case the dates, user_doc_no and recorded_date come back as NULL and end
        ' up as empty strings below.
        Dim mySQL = "SELECT VS_Marriage_Custom.*, VS_Marriage.ApplDate, VS_Marriage.IssueDate, VS_Marriage.ExpireDate, VS_Marriage.EffectDate, user_doc_no, recorded_date " & _
            "FROM VS_Marriage_Custom LEFT JOIN VS_Marriage " & _
            "ON VS_Marriage_Custom.doc_no = VS_Marriage.doc_no " & _
            "LEFT JOIN DOC " & _
            "ON VS_Marriage_Custom.doc_no = DOC.doc_no"


        myCommand0.CommandText = mySQL
        ' The reader is forward-only, and each Read call below handles one complete license with
        ' its parties, parents, witnesses and official before moving on.
        myReader = myCommand0.ExecuteReader()

        While myReader.Read

            ' A fresh list for each row, so field values from one license never leak into the next
            ' license's cleaning.
            Dim myDirtyData0 As New List(Of DirtyFieldData)

            ' Appending "" turns a DBNull into an empty string, and Val of that gives 0. So a
            ' missing doc_no becomes 0 rather than throwing, and it is later used to find this
            ' document's parents in VS_PARTY_PARENTS.
            Dim doc_no As Integer = Val(myReader("doc_no") & "")
            Dim userDocNumber As String = String.Empty
            ' A NULL column leaves userDocNumber empty, and any other value is trimmed. Every
            ' reader column below is read with this same pattern, so a missing value reaches the
            ' cleaner as an empty string rather than as DBNull.
            If Not String.IsNullOrEmpty("user_doc_no") Then
                If Not IsDBNull(myReader("user_doc_no")) Then
                    userDocNumber = Trim(myReader("user_doc_no"))
                End If
            End If

            ' Each DirtyFieldData carries a key (FieldName), a type tag and a raw value. The
            ' cleaner receives them as a list and looks at the keys, not at positions, so the key
            ' text must match what the cleaner expects.
            Dim myItem As New DirtyFieldData
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "DocNumber"
                .SingleValue = userDocNumber
            End With
            myDirtyData0.Add(myItem)

            'Start Applications Tab

            Dim ApplicationDate As String = String.Empty
            If Not String.IsNullOrEmpty("ApplDate") Then
                If Not IsDBNull(myReader("ApplDate")) Then
                    ' If the column holds a date value, Trim first converts it to text in the
                    ' current culture's format. The item therefore carries a string tagged as
                    ' Date, not a Date object.
                    ApplicationDate = Trim(myReader("ApplDate"))
                End If
            End If
            ' A new object is needed for each field. The list keeps references, so changing and
            ' re-adding the same instance would leave every entry showing the last field's values.
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Date
                .FieldName = "ApplicationDate"
                .SingleValue = ApplicationDate
            End With
            myDirtyData0.Add(myItem)

            ' EffectDate from VS_Marriage is passed to the cleaner under the key MarriageDate, not
            ' under its own name.
            Dim EffectDate As String = String.Empty
            If Not String.IsNullOrEmpty("EffectDate") Then
                If Not IsDBNull(myReader("EffectDate")) Then
                    EffectDate = Trim(myReader("EffectDate"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Date
                .FieldName = "MarriageDate"
                .SingleValue = EffectDate
            End With
            myDirtyData0.Add(myItem)

            Dim IssueDate As String = String.Empty
            If Not String.IsNullOrEmpty("IssueDate") Then
                If Not IsDBNull(myReader("IssueDate")) Then
                    IssueDate = Trim(myReader("IssueDate"))
                End If
            End If
            myItem = New DirtyFieldData
            With myItem
                .DataType = ConvertedDataType.Date
                .FieldName = "IssueDate"
                .SingleValue = IssueDate
            End With
            myDirtyData0.Add(myItem)

            Dim RecordedDate As String = String.Empty
            ' recorded_date is one of the columns brought in by the join on DOC, so it is empty
            ' whenever the document has no DOC row.
            If Not String.IsNullOrEmpty("recorded_date") Then
                If Not IsDBNull(myReader("recorded_date")) Then
                    RecordedDate = Trim(myReader("recorded_date"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Date
                .FieldName = "RecordedDate"
                .SingleValue = RecordedDate
            End With
            myDirtyData0.Add(myItem)

            Dim CeremonyType As String = String.Empty
            ' Source columns are addressed by their exact display names, including colons, commas
            ' and parentheses. If a name is not in the result set, the reader indexer throws
            ' IndexOutOfRangeException and the whole conversion stops at that row.
            If Not String.IsNullOrEmpty("Ceremony: Type (Religious or Civil)") Then
                If Not IsDBNull(myReader("Ceremony: Type (Religious or Civil)")) Then
                    CeremonyType = Trim(myReader("Ceremony: Type (Religious or Civil)"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "CeremonyType"
                .SingleValue = CeremonyType
            End With
            myDirtyData0.Add(myItem)

            Dim HowRelated As String = String.Empty
            If Not String.IsNullOrEmpty("Relationship") Then
                If Not IsDBNull(myReader("Relationship")) Then
                    HowRelated = Trim(myReader("Relationship"))
                End If
            End If
            ' The literal NONE is treated the same as a missing value. For example, "NONE" becomes
            ' "", while "Cousin" passes through unchanged.
            If String.IsNullOrEmpty(HowRelated) Or HowRelated = "NONE" Then
                HowRelated = String.Empty
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "HowRelated"
                .SingleValue = HowRelated
            End With
            myDirtyData0.Add(myItem)

            ' The ceremony county and city are read here, but only the city is later copied
            ' straight into the license, together with the cleaned ceremony state.
            Dim CeremonyCounty As String = String.Empty
            If Not String.IsNullOrEmpty("Ceremony: County") Then
                If Not IsDBNull(myReader("Ceremony: County")) Then
                    CeremonyCounty = Trim(myReader("Ceremony: County"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "CeremonyCounty"
                .SingleValue = CeremonyCounty
            End With
            myDirtyData0.Add(myItem)

            Dim CeremonyCity As String = String.Empty
            If Not String.IsNullOrEmpty("Ceremony: City, Village, or Town") Then
                If Not IsDBNull(myReader("Ceremony: City, Village, or Town")) Then
                    CeremonyCity = Trim(myReader("Ceremony: City, Village, or Town"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "CeremonyCity"
                .SingleValue = CeremonyCity
            End With
            myDirtyData0.Add(myItem)

            'PostMarriage Address

            Dim ResidenceStreet As String = String.Empty
            ' The post-marriage address columns become the license's Residence fields. The state
            ' text is turned into an ID only after cleaning, through GetStateID.
            If Not String.IsNullOrEmpty("Post Marriage: Street Address") Then
                If Not IsDBNull(myReader("Post Marriage: Street Address")) Then
                    ResidenceStreet = Trim(myReader("Post Marriage: Street Address"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "ResidenceStreet"
                .SingleValue = ResidenceStreet
            End With
            myDirtyData0.Add(myItem)

            Dim ResidenceCity As String = String.Empty
            If Not String.IsNullOrEmpty("Post Marriage: City") Then
                If Not IsDBNull(myReader("Post Marriage: City")) Then
                    ResidenceCity = Trim(myReader("Post Marriage: City"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "ResidenceCity"
                .SingleValue = ResidenceCity
            End With
            myDirtyData0.Add(myItem)

            Dim ResidenceState As String = String.Empty
            If Not String.IsNullOrEmpty("Post Marriage: State") Then
                If Not IsDBNull(myReader("Post Marriage: State")) Then
                    ResidenceState = Trim(myReader("Post Marriage: State"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "ResidenceState"
                .SingleValue = ResidenceState
            End With
            myDirtyData0.Add(myItem)

            Dim ResidenceZip As String = String.Empty
            If Not String.IsNullOrEmpty("Post Marriage: Zipcode") Then
                If Not IsDBNull(myReader("Post Marriage: Zipcode")) Then
                    ResidenceZip = Trim(myReader("Post Marriage: Zipcode"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "ResidenceZip"
                .SingleValue = ResidenceZip
            End With
            myDirtyData0.Add(myItem)

            ' The status shows the document number before cleaning and storing start, so if either
            ' step throws, the last number shown identifies the row that failed.
            UpdateStatus("Converting marriage license " & userDocNumber, False)

            ' The cleaner turns the list of raw strings into one object with typed properties.
            ' Everything stored for the license is taken from that object, not from the reader.
            Dim myMarriageLicense = MarriageLicenseTextCleaner.Clean(myDirtyData0)

            ' **SAVE RECORD

            Dim myMarriageActualLicenses As New List(Of Domain.MarriageLicense)
            ' Every destination column that has no source value gets an explicit 0 or empty
            ' string, so no property is left unset when it is stored.
            Dim myLicense As New Domain.MarriageLicense
            With myLicense
                ' The document ID is looked up in the destination by the cleaned license number,
                ' not by the source doc_no.
                .DocID = GetDocID(conDest, myMarriageLicense.LicenseNumber)
                .ReceiptID = 0 'Need to add Receipt/cashsale data first.
                .LicenseNumber = myMarriageLicense.LicenseNumber
                .IssuedBy = 0 'Need to add Clerk Data
                .ApplicationDate = myMarriageLicense.ApplicationDate
                .IssuedByCounty = myMarriageLicense.IssuedByCounty
                .CeremonyCounty = myMarriageLicense.IssuedByCounty
                .CeremonyType = myMarriageLicense.CeremonyType
                .RecordedDocID = 0 'Need to add document data first.
                .AreApplicantsRelated = myMarriageLicense.AreApplicantsRelated
                .HowRelated = myMarriageLicense.HowRelated
                .IssuedByTitle = String.Empty
                .MarriageLocation = String.Empty
                .CeremonyCity = myMarriageLicense.CeremonyCity
                .CeremonyState = myMarriageLicense.CeremonyState
                .RecordeByTitle = String.Empty
                .MarriageDate = myMarriageLicense.MarriageDate
                .ResidenceStreet = myMarriageLicense.ResidenceStreet
                .ResidenceCity = myMarriageLicense.ResidenceCity
                ' The cleaned state text is mapped to the destination's state ID. The license
                ' keeps that ID, not the text.
                .ResidenceState = GetStateID(conDest, myMarriageLicense.ResidenceState)
                .ResidenceZip = myMarriageLicense.ResidenceZip
                .RecordedDate = myMarriageLicense.RecordedDate
            End With
            ' StoreLicenses takes a list, so each license is wrapped in a list of one and stored
            ' on its own.
            myMarriageActualLicenses.Add(myLicense)

            ConversionStorage.DataController.MarriageLicense.StoreLicenses(myMarriageActualLicenses)

            ' IDENT_CURRENT returns the last identity value generated for MarriageLicenses. This
            ' read must come right after the store and before any other insert into that table,
            ' because the parties and witnesses below are linked through this value.
            mySQL = "SELECT IDENT_CURRENT('MarriageLicenses')"
            myCommand.CommandText = mySQL
            ' Appending "" maps a NULL scalar to an empty string, so Val gives 0 instead of
            ' throwing when no identity exists.
            Dim myLicenseID As Integer = Val(myCommand.ExecuteScalar & "")

            ' The bride's fields go into their own list, using the same keys as the groom's list
            ' further down, so one cleaner handles both parties.
            Dim myBridePartyData As New List(Of DirtyFieldData)

            '' Bride Data ...
            'Bride: Residence County
            Dim BrideResCounty As String = String.Empty
            ' The bride's residence county goes in under the key ResidenceCounty, and after
            ' cleaning it is read back as the County property.
            If Not String.IsNullOrEmpty("Bride: Residence County") Then
                If Not IsDBNull(myReader("Bride: Residence County")) Then
                    BrideResCounty = Trim(myReader("Bride: Residence County"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "ResidenceCounty"
                .SingleValue = BrideResCounty
            End With
            myBridePartyData.Add(myItem)

            'Bride: Birth City
            Dim BridePlaceOfBirth As String = String.Empty
            ' The birth city column is passed under the broader key BirthPlace.
            If Not String.IsNullOrEmpty("Bride: Birth City") Then
                If Not IsDBNull(myReader("Bride: Birth City")) Then
                    BridePlaceOfBirth = Trim(myReader("Bride: Birth City"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "BirthPlace"
                .SingleValue = BridePlaceOfBirth
            End With
            myBridePartyData.Add(myItem)


            '#8.3 Race
            Dim BrideRace As String = String.Empty
            If Not String.IsNullOrEmpty("Bride: Race") Then
                If Not IsDBNull(myReader("Bride: Race")) Then
                    BrideRace = Trim(myReader("Bride: Race"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "Race"
                .SingleValue = BrideRace
            End With
            myBridePartyData.Add(myItem)


            '#12.7 Bride: Number of Previous Marriages (1,2,3,...)
            Dim BrideMarriageCount As Integer = 0
            ' Val reads the leading digits and gives 0 for NULL or non-numeric text, so a value
            ' the source cannot parse counts as no previous marriages.
            If Not String.IsNullOrEmpty("Bride: Number of Previous Marriages (1,2,3,...)") Then
                If Not IsDBNull(myReader("Bride: Number of Previous Marriages (1,2,3,...)")) Then
                    BrideMarriageCount = Val(myReader("Bride: Number of Previous Marriages (1,2,3,...)") & "")
                End If
            End If
            ' One is added so the stored number includes this marriage. For example, 2 previous
            ' marriages gives 3, and a NULL gives 1.
            BrideMarriageCount = BrideMarriageCount + 1
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Numeric
                .FieldName = "MarriageCount"
                .SingleValue = BrideMarriageCount
            End With
            myBridePartyData.Add(myItem)

            '#12.8 Bride: Last Marriage: End Date (MM/DD/YYYY)
            Dim BrideLastEndMarriageDate As String = String.Empty
            ' The end date stays as trimmed text tagged Date, and the cleaner produces the
            ' DateEnded value that the party receives.
            If Not String.IsNullOrEmpty("Bride: Last Marriage: End Date (MM/DD/YYYY)") Then
                If Not IsDBNull(myReader("Bride: Last Marriage: End Date (MM/DD/YYYY)")) Then
                    BrideLastEndMarriageDate = Trim(myReader("Bride: Last Marriage: End Date (MM/DD/YYYY)"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Date
                .FieldName = "DateEnded"
                .SingleValue = BrideLastEndMarriageDate
            End With
            myBridePartyData.Add(myItem)

            '#12.9 Bride: Last Marriage: Death, Dissolution or Invalidity
            Dim BrideLastEndReason As String = String.Empty
            ' The end-reason text is not stored on the party. After cleaning, it is turned into a
            ' MarriageEndReasons ID.
            If Not String.IsNullOrEmpty("Bride: Last Marriage: Death, Dissolution or Invalidity") Then
                If Not IsDBNull(myReader("Bride: Last Marriage: Death, Dissolution or Invalidity")) Then
                    BrideLastEndReason = Trim(myReader("Bride: Last Marriage: Death, Dissolution or Invalidity"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "EndReason"
                .SingleValue = BrideLastEndReason
            End With
            myBridePartyData.Add(myItem)

            '#12.11 Bride: Last Marriage: County
            Dim BrideLastCounty As String = String.Empty
            ' The county of the last marriage is passed under the key PreviousMarriageLocation.
            If Not String.IsNullOrEmpty("Bride: Last Marriage: County") Then
                If Not IsDBNull(myReader("Bride: Last Marriage: County")) Then
                    BrideLastCounty = Trim(myReader("Bride: Last Marriage: County"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousMarriageLocation"
                .SingleValue = BrideLastCounty
            End With
            myBridePartyData.Add(myItem)

            '#12.12 Bride: Previous Last Name
            Dim BridePreviousLastName As String = String.Empty
            ' The previous names are preferred over the post-marriage names when the party's main
            ' name fields are filled in below.
            If Not String.IsNullOrEmpty("Bride: Previous Last Name") Then
                If Not IsDBNull(myReader("Bride: Previous Last Name")) Then
                    BridePreviousLastName = Trim(myReader("Bride: Previous Last Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousLastName"
                .SingleValue = BridePreviousLastName
            End With
            myBridePartyData.Add(myItem)

            '#12.13 Bride: Previous First Name
            Dim BridePreviousFirstName As String = String.Empty
            If Not String.IsNullOrEmpty("Bride: Previous First Name") Then
                If Not IsDBNull(myReader("Bride: Previous First Name")) Then
                    BridePreviousFirstName = Trim(myReader("Bride: Previous First Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousFirstName"
                .SingleValue = BridePreviousFirstName
            End With
            myBridePartyData.Add(myItem)

            '#12.14 Bride: Previous Middle Name
            Dim BridePreviousMiddleName As String = String.Empty
            If Not String.IsNullOrEmpty("Bride: Previous Middle Name") Then
                If Not IsDBNull(myReader("Bride: Previous Middle Name")) Then
                    BridePreviousMiddleName = Trim(myReader("Bride: Previous Middle Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousMiddleName"
                .SingleValue = BridePreviousMiddleName
            End With
            myBridePartyData.Add(myItem)

            '#12.15 Bride: Last Name after the marriage
            Dim BrideAltLastName As String = String.Empty
            ' The post-marriage names use the Alt keys. They act as a fallback for the main name
            ' and are also kept in the Alt fields.
            If Not String.IsNullOrEmpty("Post Marriage: Bride: Last Name") Then
                If Not IsDBNull(myReader("Post Marriage: Bride: Last Name")) Then
                    BrideAltLastName = Trim(myReader("Post Marriage: Bride: Last Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "AltLastName"
                .SingleValue = BrideAltLastName
            End With
            myBridePartyData.Add(myItem)

            '#12.16 Bride: First Name after the marriage
            Dim BrideAltFirstName As String = String.Empty
            If Not String.IsNullOrEmpty("Post Marriage: Bride: First Name") Then
                If Not IsDBNull(myReader("Post Marriage: Bride: First Name")) Then
                    BrideAltFirstName = Trim(myReader("Post Marriage: Bride: First Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "AltFirstName"
                .SingleValue = BrideAltFirstName
            End With
            myBridePartyData.Add(myItem)

            '#12.17 Bride: Middle Name after the marriage
            Dim BrideAltMiddleName As String = String.Empty
            If Not String.IsNullOrEmpty("Post Marriage: Bride: Middle Name") Then
                If Not IsDBNull(myReader("Post Marriage: Bride: Middle Name")) Then
                    BrideAltMiddleName = Trim(myReader("Post Marriage: Bride: Middle Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "AltMiddleName"
                .SingleValue = BrideAltMiddleName
            End With
            myBridePartyData.Add(myItem)


            '#12.19 Bride: Felon Indicator (Y/N)
            Dim BrideFelonIndicator As String = String.Empty
            ' The Y/N indicator is passed as raw text, and the cleaned HasFelonyConviction is
            ' copied to the party unchanged.
            If Not String.IsNullOrEmpty("Bride: Felon Indicator (Y/N)") Then
                If Not IsDBNull(myReader("Bride: Felon Indicator (Y/N)")) Then
                    BrideFelonIndicator = Trim(myReader("Bride: Felon Indicator (Y/N)"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "HasFelonyConviction"
                .SingleValue = BrideFelonIndicator
            End With
            myBridePartyData.Add(myItem)

            '#12.20 Bride: Felony Jurisdiction
            Dim BrideFelonyJurisdiction As String = String.Empty
            If Not String.IsNullOrEmpty("Bride: Felony Jurisdiction") Then
                If Not IsDBNull(myReader("Bride: Felony Jurisdiction")) Then
                    BrideFelonyJurisdiction = Trim(myReader("Bride: Felony Jurisdiction"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "FelonyLocation"
                .SingleValue = BrideFelonyJurisdiction
            End With
            myBridePartyData.Add(myItem)

            ' This fixed Type item marks the list as the bride's party with the value 2. The
            ' groom's list uses 1.
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Numeric
                .FieldName = "Type"
                .SingleValue = 2
            End With
            myBridePartyData.Add(myItem)

            '' ** MAKE BRIDE PARTIES GO ...
            Dim myParties As New List(Of Domain.MarriageParty)
            ' The cleaned bride party supplies every party field below, and also the race and
            ' end-reason text used for the lookups.
            Dim brideDirtyParty = MarriagePartyTextCleaner.Clean(myBridePartyData)

            'Insert the missing values for brides previous end marriage reason and race if they exist
            Dim previousMarriageEndReasonID As Integer = GetEndReasonID(conDest, brideDirtyParty.PreviousEndReason)
            If (previousMarriageEndReasonID = 0) Then
                ' SqlSafe is applied to the value before it is placed inside the quoted literal,
                ' and Active is always set to 1 for rows added here.
                mySQL = "INSERT INTO MarriageEndReasons ([Reason], [Active]) VALUES ('" + SqlSafe(brideDirtyParty.PreviousEndReason) + "', 1)"
                myCommand.CommandText = mySQL
                myCommand.ExecuteNonQuery()
                ' The ID is looked up again by text instead of with IDENT_CURRENT, so it comes
                ' from the same lookup path that future rows will use.
                previousMarriageEndReasonID = GetEndReasonID(conDest, brideDirtyParty.PreviousEndReason)
            End If

            ' Race follows the same find-or-insert steps in MarriageRaces, so RaceID ends up as 0
            ' only if the lookup still fails after the insert.
            Dim bridesRaceID As Integer = GetRaceID(conDest, brideDirtyParty.Race)
            If (bridesRaceID = 0) Then
                mySQL = "INSERT INTO MarriageRaces ([Race], [Active]) VALUES ('" + SqlSafe(brideDirtyParty.Race) + "', 1)"
                myCommand.CommandText = mySQL
                myCommand.ExecuteNonQuery()
                bridesRaceID = GetRaceID(conDest, brideDirtyParty.Race)
            End If


            Dim myParty As New Domain.MarriageParty
            ' The license identity read above is the only link between this party and its license.
            myParty.LicenseID = myLicenseID
            myParty.Type = brideDirtyParty.PartyType
            ' The previous name wins when present, and the post-marriage name is used otherwise.
            ' For example, Prev "Smith" with Alt "Jones" gives Smith, while Prev "" with Alt
            ' "Jones" gives Jones. The middle and first names are chosen the same way, each on its
            ' own.
            myParty.LastName = If(String.IsNullOrEmpty(brideDirtyParty.PrevLastName), brideDirtyParty.AltLastName, brideDirtyParty.PrevLastName)
            myParty.FirstName = If(String.IsNullOrEmpty(brideDirtyParty.PrevFirstName), brideDirtyParty.AltFirstName, brideDirtyParty.PrevFirstName)
            myParty.MiddleName = If(String.IsNullOrEmpty(brideDirtyParty.PrevMiddleName), brideDirtyParty.AltMiddleName, brideDirtyParty.PrevMiddleName)
            ' This count already includes the +1 added before cleaning.
            myParty.MarrigeCount = brideDirtyParty.MarriageCount
            ' Parent details, address, SSN and the other fields with no source column are filled
            ' with empty strings or 0. The parents go into their own table after the party is
            ' stored.
            myParty.CourtType = String.Empty
            myParty.ResidenceCounty = brideDirtyParty.County
            myParty.BirthPlace = brideDirtyParty.BirthPlace
            myParty.RaceID = bridesRaceID
            myParty.DateEnded = brideDirtyParty.DateEnded
            myParty.EndReasonID = previousMarriageEndReasonID
            myParty.MaidenName = String.Empty
            myParty.MaritalStatus = String.Empty
            myParty.ProofDescription = String.Empty
            myParty.MaritalStatusID = 0
            myParty.SSN = String.Empty
            myParty.PreviousMarriageLocation = brideDirtyParty.PreviousMarriageLocation
            myParty.FatherBirthLocation = String.Empty
            myParty.FatherName = String.Empty
            myParty.FatherPOB = 0
            myParty.MotherBirthLocation = String.Empty
            myParty.MotherName = String.Empty
            myParty.MotherPOB = 0
            myParty.Street = String.Empty
            myParty.City = String.Empty
            myParty.State = 0
            myParty.Zip = String.Empty
            myParty.AltCity = String.Empty
            myParty.AltCounty = String.Empty
            myParty.BirthName = String.Empty
            ' The Alt names are stored even when they were also used as the main name above, so
            ' the post-marriage names are never lost.
            myParty.AltFirstName = brideDirtyParty.AltFirstName
            myParty.AltMiddleName = brideDirtyParty.AltMiddleName
            myParty.AltLastName = brideDirtyParty.AltLastName
            myParty.FelonyLocation = brideDirtyParty.FelonlyLocation
            myParty.HasFelonyConviction = brideDirtyParty.HasFelonyConviction

            myParties.Add(myParty)

            ' Only this one bride party is stored here, so the identity read that follows belongs
            ' to her and not to the groom.
            ConversionStorage.DataController.MarriageParty.StoreMarriageParties(myParties)

            ' The bride's new party ID must be read before the groom is stored, because the
            ' groom's store would move IDENT_CURRENT forward.
            mySQL = "SELECT IDENT_CURRENT ('MarriageParties')"
            myCommand.CommandText = mySQL
            Dim brideMarriagePartyID As Integer = Val(myCommand.ExecuteScalar() & "")

            ' A new DataTable for each query matters because Fill adds rows to the table it is
            ' given. Reusing one table would insert earlier parents again under the wrong type.
            Dim myData0 As New DataTable
            'Start Application Tab

            'Bride Parents
            mySQL = "SELECT * FROM VS_PARTY_PARENTS WHERE doc_no = " & doc_no & " AND section = 2 and rec_type = 'F'"
            ' Section 2 selects the bride's parent rows for this document. The 'F' rows are
            ' inserted with parent Type 1.
            myCommandW.CommandText = mySQL
            da0.SelectCommand = myCommandW
            da0.Fill(myData0)
            For Each dr0 As DataRow In myData0.Rows
                Dim FirstName As String = ""
                Dim MiddleName As String = ""
                Dim LastName As String = ""
                If Not IsDBNull(dr0("FirstName")) Then FirstName = Trim(dr0("FirstName"))
                If Not IsDBNull(dr0("MiddleName")) Then MiddleName = Trim(dr0("MiddleName"))
                If Not IsDBNull(dr0("LastName")) Then LastName = Trim(dr0("LastName"))
                ' A parent row is written only when it has a last name, while the first and middle
                ' names may be empty strings.
                If Not String.IsNullOrEmpty(LastName) Then
                    mySQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [LastName], [Type]) VALUES (" & brideMarriagePartyID & ", '" & SqlSafe(FirstName) & "', '" & SqlSafe(MiddleName) & "', '" & SqlSafe(LastName) & "', " & 1 & ")"
                    myCommand.CommandText = mySQL
                    myCommand.ExecuteNonQuery()
                End If
            Next


            Dim myData1 As New DataTable
            ' The bride's 'M' rows are loaded into their own table and inserted with parent Type
            ' 2.
            mySQL = "SELECT * FROM VS_PARTY_PARENTS WHERE doc_no = " & doc_no & " AND section = 2 and rec_type = 'M'"
            myCommandW.CommandText = mySQL
            da0.SelectCommand = myCommandW
            da0.Fill(myData1)
            For Each dr1 As DataRow In myData1.Rows
                Dim FirstName As String = ""
                Dim MiddleName As String = ""
                Dim LastName As String = ""
                If Not IsDBNull(dr1("FirstName")) Then FirstName = Trim(dr1("FirstName"))
                If Not IsDBNull(dr1("MiddleName")) Then MiddleName = Trim(dr1("MiddleName"))
                If Not IsDBNull(dr1("LastName")) Then LastName = Trim(dr1("LastName"))
                If Not String.IsNullOrEmpty(LastName) Then
                    mySQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [LastName], [Type]) VALUES (" & brideMarriagePartyID & ", '" & SqlSafe(FirstName) & "', '" & SqlSafe(MiddleName) & "', '" & SqlSafe(LastName) & "', " & 2 & ")"
                    myCommand.CommandText = mySQL
                    myCommand.ExecuteNonQuery()
                End If
            Next
            'End Application Tab


            Dim myGroomPartyData As New List(Of DirtyFieldData)
            '' Groom Data ...

            '#8.7  Residence County
            Dim GroomResCounty As String = String.Empty
            ' The groom's fields mirror the bride's list key for key, and they are read from the
            ' Groom-prefixed source columns.
            If Not String.IsNullOrEmpty("Groom: Residence County") Then
                If Not IsDBNull(myReader("Groom: Residence County")) Then
                    GroomResCounty = Trim(myReader("Groom: Residence County"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "ResidenceCounty"
                .SingleValue = GroomResCounty
            End With
            myGroomPartyData.Add(myItem)

            'Groom: Birth City
            Dim GroomPlaceBirth As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Birth City") Then
                If Not IsDBNull(myReader("Groom: Birth City")) Then
                    GroomPlaceBirth = Trim(myReader("Groom: Birth City"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "BirthPlace"
                .SingleValue = GroomPlaceBirth
            End With
            myGroomPartyData.Add(myItem)


            '#8.3 Race
            Dim GroomRace As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Race") Then
                If Not IsDBNull(myReader("Groom: Race")) Then
                    GroomRace = Trim(myReader("Groom: Race"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "Race"
                .SingleValue = GroomRace
            End With
            myGroomPartyData.Add(myItem)

            'Groom: Number of Previous Marriages
            Dim GroomMarriageCount As Integer = 0
            ' Same parsing as for the bride: NULL or non-numeric text counts as 0 previous
            ' marriages.
            If Not String.IsNullOrEmpty("Groom: Number of Previous Marriages (1,2,3,...)") Then
                If Not IsDBNull(myReader("Groom: Number of Previous Marriages (1,2,3,...)")) Then
                    GroomMarriageCount = Val(myReader("Groom: Number of Previous Marriages (1,2,3,...)") & "")
                End If
            End If
            ' The count includes this marriage, so 0 previous marriages becomes 1 and 1 becomes 2.
            GroomMarriageCount = GroomMarriageCount + 1
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Numeric
                .FieldName = "MarriageCount"
                .SingleValue = GroomMarriageCount
            End With
            myGroomPartyData.Add(myItem)


            '#8.9 GROOM_LAST_MARR_END_DATE
            Dim GroomLastEndMarriageDate As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Last Marriage: End Date (MM/DD/YYYY)") Then
                If Not IsDBNull(myReader("Groom: Last Marriage: End Date (MM/DD/YYYY)")) Then
                    GroomLastEndMarriageDate = Trim(myReader("Groom: Last Marriage: End Date (MM/DD/YYYY)"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Date
                .FieldName = "DateEnded"
                .SingleValue = GroomLastEndMarriageDate
            End With
            myGroomPartyData.Add(myItem)

            '#8.10 GROOM_LAST_MARR_END_REASON
            Dim GroomLastEndReason As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Last Marriage: Death, Dissolution or Invalidity") Then
                If Not IsDBNull(myReader("Groom: Last Marriage: Death, Dissolution or Invalidity")) Then
                    GroomLastEndReason = Trim(myReader("Groom: Last Marriage: Death, Dissolution or Invalidity"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "EndReason"
                .SingleValue = GroomLastEndReason
            End With
            myGroomPartyData.Add(myItem)


            '#8.12 Groom: Last Marriage: County
            Dim GroomLastCounty As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Last Marriage: County") Then
                If Not IsDBNull(myReader("Groom: Last Marriage: County")) Then
                    GroomLastCounty = Trim(myReader("Groom: Last Marriage: County"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousMarriageLocation"
                .SingleValue = GroomLastCounty
            End With
            myGroomPartyData.Add(myItem)


            '#8.13 GROOM_LAST_NAME
            Dim GroomPreviousLastName As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Previous Last Name") Then
                If Not IsDBNull(myReader("Groom: Previous Last Name")) Then
                    GroomPreviousLastName = Trim(myReader("Groom: Previous Last Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousLastName"
                .SingleValue = GroomPreviousLastName
            End With
            myGroomPartyData.Add(myItem)


            '#8.14 Groom: Previous First Name
            Dim GroomPreviousFirstName As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Previous First Name") Then
                If Not IsDBNull(myReader("Groom: Previous First Name")) Then
                    GroomPreviousFirstName = Trim(myReader("Groom: Previous First Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousFirstName"
                .SingleValue = GroomPreviousFirstName
            End With
            myGroomPartyData.Add(myItem)


            '#8.16 Groom: Previous Middle Name
            Dim GroomPreviousMiddleName As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Previous Middle Name") Then
                If Not IsDBNull(myReader("Groom: Previous Middle Name")) Then
                    GroomPreviousMiddleName = Trim(myReader("Groom: Previous Middle Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "PreviousMiddleName"
                .SingleValue = GroomPreviousMiddleName
            End With
            myGroomPartyData.Add(myItem)

            '#8.17 GROOM_ALTERNATE_NAME
            Dim GroomAltLastName As String = String.Empty
            ' The groom's post-marriage names use the same Alt keys and serve as a fallback for
            ' his main name, just as the bride's do.
            If Not String.IsNullOrEmpty("Post Marriage: Groom: Last Name") Then
                If Not IsDBNull(myReader("Post Marriage: Groom: Last Name")) Then
                    GroomAltLastName = Trim(myReader("Post Marriage: Groom: Last Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "AltLastName"
                .SingleValue = GroomAltLastName
            End With
            myGroomPartyData.Add(myItem)

            '#8.18 GROOM_ALTERNATE_NAME
            Dim GroomAltFirstName As String = String.Empty
            If Not String.IsNullOrEmpty("Post Marriage: Groom: First Name") Then
                If Not IsDBNull(myReader("Post Marriage: Groom: First Name")) Then
                    GroomAltFirstName = Trim(myReader("Post Marriage: Groom: First Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "AltFirstName"
                .SingleValue = GroomAltFirstName
            End With
            myGroomPartyData.Add(myItem)

            '#8.19 GROOM_ALTERNATE_NAME
            Dim GroomAltMiddleName As String = String.Empty
            If Not String.IsNullOrEmpty("Post Marriage: Groom: Middle Name") Then
                If Not IsDBNull(myReader("Post Marriage: Groom: Middle Name")) Then
                    GroomAltMiddleName = Trim(myReader("Post Marriage: Groom: Middle Name"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "AltMiddleName"
                .SingleValue = GroomAltMiddleName
            End With
            myGroomPartyData.Add(myItem)

            '#8.21  Groom: Felon Indicator (Y/N)
            Dim GroomFelonIndicator As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Felon Indicator (Y/N)") Then
                If Not IsDBNull(myReader("Groom: Felon Indicator (Y/N)")) Then
                    GroomFelonIndicator = Trim(myReader("Groom: Felon Indicator (Y/N)"))
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "HasFelonyConviction"
                .SingleValue = GroomFelonIndicator
            End With
            myGroomPartyData.Add(myItem)

            '#8.22 Groom: Felony Jurisdiction
            Dim GroomFelonyJurisdiction As String = String.Empty
            If Not String.IsNullOrEmpty("Groom: Felony Jurisdiction") Then
                If Not IsDBNull(myReader("Groom: Felony Jurisdiction")) Then
                    GroomFelonyJurisdiction = Trim(myReader("Groom: Felony Jurisdiction")) ''GROOM FELONY CONVICTION LOCATION
                End If
            End If
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.String
                .FieldName = "FelonyLocation"
                .SingleValue = GroomFelonyJurisdiction
            End With
            myGroomPartyData.Add(myItem)

            ' The fixed Type 1 marks this list as the groom's party.
            myItem = New DirtyFieldData()
            With myItem
                .DataType = ConvertedDataType.Numeric
                .FieldName = "Type"
                .SingleValue = 1
            End With
            myGroomPartyData.Add(myItem)

            '' ** MAKE GROOM PARTIES GO ...
            Dim myGroomParties As New List(Of Domain.MarriageParty)
            ' The groom is cleaned separately with the same cleaner, and the bride's cleaned
            ' values are not reused.
            Dim groomDirtyParty = MarriagePartyTextCleaner.Clean(myGroomPartyData)

            'Insert the missing values for grooms previous end marriage reason and race if they exist
            Dim groomMarriageEndReasonID As Integer = GetEndReasonID(conDest, groomDirtyParty.PreviousEndReason)
            ' This is the same find-or-insert step as for the bride, so if both name a new reason,
            ' the bride's insert adds it and the groom's lookup then finds it.
            If (groomMarriageEndReasonID = 0) Then
                mySQL = "INSERT INTO MarriageEndReasons ([Reason], [Active]) VALUES ('" + SqlSafe(groomDirtyParty.PreviousEndReason) + "', 1)"
                myCommand.CommandText = mySQL
                myCommand.ExecuteNonQuery()
                groomMarriageEndReasonID = GetEndReasonID(conDest, groomDirtyParty.PreviousEndReason)
            End If

            Dim groomsRaceID As Integer = GetRaceID(conDest, groomDirtyParty.Race)
            ' The race lookup works the same way, so a race first seen on the bride is already
            ' present when the groom is processed.
            If (groomsRaceID = 0) Then
                mySQL = "INSERT INTO MarriageRaces ([Race], [Active]) VALUES ('" + SqlSafe(groomDirtyParty.Race) + "', 1)"
                myCommand.CommandText = mySQL
                myCommand.ExecuteNonQuery()
                groomsRaceID = GetRaceID(conDest, groomDirtyParty.Race)
            End If

            Dim myGroomParty As New Domain.MarriageParty
            ' The groom is linked to the same license identity as the bride.
            myGroomParty.LicenseID = myLicenseID
            myGroomParty.Type = groomDirtyParty.PartyType
            ' Each name part falls back from the previous name to the post-marriage name
            ' separately, so a party can end up with a previous last name and a post-marriage
            ' first name.
            myGroomParty.LastName = If(String.IsNullOrEmpty(groomDirtyParty.PrevLastName), groomDirtyParty.AltLastName, groomDirtyParty.PrevLastName)
            myGroomParty.FirstName = If(String.IsNullOrEmpty(groomDirtyParty.PrevFirstName), groomDirtyParty.AltFirstName, groomDirtyParty.PrevFirstName)
            myGroomParty.MiddleName = If(String.IsNullOrEmpty(groomDirtyParty.PrevMiddleName), groomDirtyParty.AltMiddleName, groomDirtyParty.PrevMiddleName)
            myGroomParty.MarrigeCount = groomDirtyParty.MarriageCount
            myGroomParty.CourtType = String.Empty
            myGroomParty.ResidenceCounty = groomDirtyParty.County
            myGroomParty.BirthPlace = groomDirtyParty.BirthPlace
            myGroomParty.RaceID = groomsRaceID
            myGroomParty.DateEnded = groomDirtyParty.DateEnded
            myGroomParty.EndReasonID = groomMarriageEndReasonID
            myGroomParty.MaidenName = String.Empty
            myGroomParty.MaritalStatus = String.Empty
            myGroomParty.ProofDescription = String.Empty
            myGroomParty.MaritalStatusID = 0
            myGroomParty.SSN = String.Empty
            myGroomParty.PreviousMarriageLocation = groomDirtyParty.PreviousMarriageLocation
            myGroomParty.FatherBirthLocation = String.Empty
            myGroomParty.FatherName = String.Empty
            myGroomParty.FatherPOB = 0
            myGroomParty.MotherBirthLocation = String.Empty
            myGroomParty.MotherName = String.Empty
            myGroomParty.MotherPOB = 0
            myGroomParty.Street = String.Empty
            myGroomParty.City = String.Empty
            myGroomParty.State = 0
            myGroomParty.Zip = String.Empty
            myGroomParty.AltCity = String.Empty
            myGroomParty.AltCounty = String.Empty
            myGroomParty.BirthName = String.Empty
            myGroomParty.AltFirstName = groomDirtyParty.AltFirstName
            myGroomParty.AltMiddleName = groomDirtyParty.AltMiddleName
            myGroomParty.AltLastName = groomDirtyParty.AltLastName
            myGroomParty.FelonyLocation = groomDirtyParty.FelonlyLocation
            myGroomParty.HasFelonyConviction = groomDirtyParty.HasFelonyConviction

            myGroomParties.Add(myGroomParty)

            ' Storing the groom after the bride's identity has been read keeps the two party IDs
            ' separate.
            ConversionStorage.DataController.MarriageParty.StoreMarriageParties(myGroomParties)

            mySQL = "SELECT IDENT_CURRENT ('MarriageParties')"
            myCommand.CommandText = mySQL
            ' This ID is used for the groom's parent rows below.
            Dim groomMarriagePartyID As Integer = Val(myCommand.ExecuteScalar() & "")


            Dim myData2 As New DataTable
            'Start Application Tab
            mySQL = "SELECT * FROM VS_PARTY_PARENTS WHERE doc_no = " & doc_no & " AND section = 1 and rec_type = 'F'"
            ' Section 1 selects the groom's parent rows. The 'F' rows get parent Type 1, as they
            ' do for the bride.
            myCommandW.CommandText = mySQL
            da0.SelectCommand = myCommandW
            da0.Fill(myData2)
            For Each dr As DataRow In myData2.Rows
                Dim FirstName As String = ""
                Dim MiddleName As String = ""
                Dim LastName As String = ""
                If Not IsDBNull(dr("FirstName")) Then FirstName = Trim(dr("FirstName"))
                If Not IsDBNull(dr("MiddleName")) Then MiddleName = Trim(dr("MiddleName"))
                If Not IsDBNull(dr("LastName")) Then LastName = Trim(dr("LastName"))
                ' As with the bride, rows with an empty last name are skipped.
                If Not String.IsNullOrEmpty(LastName) Then
                    mySQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [LastName], [Type]) VALUES (" & groomMarriagePartyID & ", '" & SqlSafe(FirstName) & "', '" & SqlSafe(MiddleName) & "', '" & SqlSafe(LastName) & "', " & 1 & ")"
                    myCommand.CommandText = mySQL
                    myCommand.ExecuteNonQuery()
                End If
            Next


            Dim myData3 As New DataTable
            mySQL = "SELECT * FROM VS_PARTY_PARENTS WHERE doc_no = " & doc_no & " AND section = 1 and rec_type = 'M'"
            ' The groom's 'M' rows get parent Type 2, and they use a table of their own so the 'F'
            ' rows are not inserted twice.
            myCommandW.CommandText = mySQL
            da0.SelectCommand = myCommandW
            da0.Fill(myData3)
            For Each dr2 As DataRow In myData3.Rows
                Dim FirstName As String = ""
                Dim MiddleName As String = ""
                Dim LastName As String = ""
                If Not IsDBNull(dr2("FirstName")) Then FirstName = Trim(dr2("FirstName"))
                If Not IsDBNull(dr2("MiddleName")) Then MiddleName = Trim(dr2("MiddleName"))
                If Not IsDBNull(dr2("LastName")) Then LastName = Trim(dr2("LastName"))
                If Not String.IsNullOrEmpty(LastName) Then
                    mySQL = "INSERT INTO MarriagePartyParents ([PartyID], [FirstName], [MiddleName], [LastName], [Type]) VALUES (" & groomMarriagePartyID & ", '" & SqlSafe(FirstName) & "', '" & SqlSafe(MiddleName) & "', '" & SqlSafe(LastName) & "', " & 2 & ")"
                    myCommand.CommandText = mySQL
                    myCommand.ExecuteNonQuery()
                End If
            Next

            'Start Witnesses tab
            Dim Witness1 As String = String.Empty
            Dim Witness2 As String = String.Empty

            ' The witness columns are read directly, so if a column name is not in the result set
            ' the reader throws, just as it does for the other columns.
            If Not IsDBNull(myReader("Witness 1")) Then
                Witness1 = Trim(myReader("Witness 1"))

            End If
            If Not IsDBNull(myReader("Witness 2")) Then
                Witness2 = Trim(myReader("Witness 2"))
            End If
            ' A witness row is written only for a non-empty name, so a license can end up with
            ' zero, one or two witness rows, each of Type 1.
            If Not String.IsNullOrEmpty(Witness1) Then
                mySQL = "INSERT INTO MarriageWitnesses ([Name],[LicenseID], [Type]) VALUES ('" & SqlSafe(Witness1) & "', " & myLicenseID & ", " & 1 & ")"
                myCommand.CommandText = mySQL
                myCommand.ExecuteNonQuery()
            End If

            If Not String.IsNullOrEmpty(Witness2) Then
                mySQL = "INSERT INTO MarriageWitnesses ([Name], [LicenseID], [Type]) VALUES ('" & SqlSafe(Witness2) & "', " & myLicenseID & ", " & 1 & ")"
                myCommand.CommandText = mySQL
                myCommand.ExecuteNonQuery()
            End If

            'Insert Marriage Officials
            Dim OfficialName1 As String = String.Empty
            ' The four official columns are read into strings, and a NULL leaves the value empty.
            If Not IsDBNull(myReader("Official 1: Name")) Then OfficialName1 = Trim(myReader("Official 1: Name"))
            Dim OfficialTitle1 As String = String.Empty
            If Not IsDBNull(myReader("Official 1: Title")) Then OfficialTitle1 = Trim(myReader("Official 1: Title"))
            Dim OfficialAddress1 As String = String.Empty
            If Not IsDBNull(myReader("Official 1: Address")) Then OfficialAddress1 = Trim(myReader("Official 1: Address"))
            Dim OfficialCredentials1 As String = String.Empty
            If Not IsDBNull(myReader("Official 1: Credentials Stored At")) Then OfficialCredentials1 = Trim(myReader("Official 1: Credentials Stored At"))

            ' The official is inserted when any one of address, name or title is present. A row
            ' with only the credentials location adds nothing. The official goes into the same
            ' MarriageWitnesses table with Type 4.
            If Not String.IsNullOrEmpty(OfficialAddress1) Or Not String.IsNullOrEmpty(OfficialName1) Or Not String.IsNullOrEmpty(OfficialTitle1) Then
                mySQL = "INSERT INTO MarriageWitnesses ([LicenseID], [Name], [Title], [Street], [Type], [CredentialsRecorded])" & _
                        " VALUES (" & myLicenseID & ", '" & SqlSafe(OfficialName1) & "', '" & SqlSafe(OfficialTitle1) & "', '" & _
                        SqlSafe(OfficialAddress1) & "', " & 4 & ", '" & SqlSafe(OfficialCredentials1) & "')"
                myCommand.CommandText = mySQL
                myCommand.ExecuteNonQuery()
            End If


        End While

        ' The reader and the commands are released only after the loop finishes normally.
        myReader.Close()
        ' Disposing the commands leaves both connections open, and the caller opened them and
        ' still owns them.
        myCommand0.Dispose()
        myCommandW.Dispose()
        myCommand.Dispose()


    End Sub
#End Region

End Class
