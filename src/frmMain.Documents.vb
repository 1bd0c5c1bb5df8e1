' Converts recorded documents from an OLE DB source table into the SQL Server destination, one
' source row at a time. ConvertDocs reads each row and gathers its raw field values into a list.
' DocumentTextCleaner.Clean turns that list into a cleaned document. The method then stores, in
' order, an optional receipt, the document, its event logs and its instrument link, and, when
' there are fees, a receipt item and two balancing transactions. After each store it reads the new
' identity value back with IDENT_CURRENT, so that later records can point to it. A department must
' be chosen in cboDepartments before the run, and mWarning records when it was not.
Imports System.Data
Imports System.Data.Sql
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reset to False at the start of each ConvertDocs call and set to True only when the run stops
    ''' because no department was chosen.
    ''' </summary>
    Private mWarning As Boolean

    ''' <summary>
    ''' conSrc must already be open, because ExecuteReader is called on it directly. destCommand
    ''' runs on conDest only to read back identity values after the DataController stores.
    ''' </summary>
    Sub ConvertDocs(ByVal conSrc As OleDbConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim srcCommand As OleDbCommand
        Dim srcCommand2 As OleDbCommand
        Dim srcReader As OleDbDataReader
        Dim destCommand As SqlClient.SqlCommand
        Dim sCommand As String

        srcCommand = New OleDbCommand
        srcCommand2 = New OleDbCommand
        destCommand = New SqlClient.SqlCommand

        Dim oda As New OleDbDataAdapter
        Dim dt As New DataTable

        srcCommand.Connection = conSrc
        srcCommand2.Connection = conSrc
        destCommand.Connection = conDest
        mWarning = False

        ' An empty department text ends the run before any source row is read, so nothing is
        ' written to the destination.
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        Dim sDepartment As String = cboDepartments.Text
        ' The department ID is resolved once, before the loop, and is stamped on every converted
        ' document.
        Dim iDepartment As Integer = GetDepartmentID(conDest, sDepartment)

        Dim RecordCount As Integer

        'Get the number of records that will be converted
        sCommand = "SELECT * FROM none_INSTRUMENTS ORDER BY FeeNum"
        srcCommand.CommandText = sCommand
        oda.SelectCommand = srcCommand
        ' Fill runs the query once just to count the rows. The same command is then run again as a
        ' forward-only reader that drives the conversion.
        oda.Fill(dt)
        RecordCount = dt.Rows.Count

        srcReader = srcCommand.ExecuteReader
        Dim cleanDoc As CleanedUpDocument
        Dim eventLog As EventLog
        Dim drAdditionalNotes As DataRow

        ' Each pass converts one source row. Every value read below comes from the reader's
        ' current row, so all of the row's records are written before Read moves on.
        Do While srcReader.Read

            ' A fresh list for each row pairs every destination field name with its target type
            ' and raw value. Clean consumes the whole list as one unit.
            Dim dirtyItems As New List(Of DirtyFieldData)


            'Get the doc number
            Dim sDocNumber As String = String.Empty
            Dim sDocNumberField As String = "FeeNum"
            ' The trimmed FeeNum stays empty when it is null. It is later used as the notes query
            ' parameter and in the status, event log and log file messages.
            If IsDBNull(srcReader(sDocNumberField)) = False Then
                sDocNumber = Trim(CType(srcReader(sDocNumberField), String))
            End If

#Region "basic_data"


            'Get the doc number
            If IsDBNull(srcReader(sDocNumberField)) = False Then
                sDocNumber = Trim(CType(srcReader(sDocNumberField), String))
            End If


            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                    .FieldName = "DocNumber",
                    .SingleValue = sDocNumber})

            'Get the document date
            Dim sInstDateField As String = "InstDate"
            Dim sDocDate As String = String.Empty
            If IsDBNull(srcReader(sInstDateField)) = False Then
                sDocDate = Trim(CType(srcReader(sInstDateField), String))
            End If

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.Date,
                                                .FieldName = "DocumentDate",
                                                .SingleValue = sDocDate})


            'Get the recorded date
            Dim sDatefiledfield = "DateFiled"
            Dim sRectimefield = "RecTime"
            ' A null DateFiled falls back to the default date, and a missing or unusable time
            ' falls back to midnight, so RecordDate always carries both a date part and a time
            ' part.
            Dim sDefaultDateValue As String = "1/1/1900"
            Dim sDefaultTimeValue As String = "12:00:00 AM"
            Dim sRecordedDate As String = String.Empty
            If IsDBNull(srcReader(sDatefiledfield)) = False Then
                ' DateValue returns a Date, which is stored here as text in the current culture's
                ' short date format.
                sRecordedDate = DateValue(Trim(srcReader(sDatefiledfield)))
            Else
                sRecordedDate = DateValue(sDefaultDateValue)
            End If

            Dim sRecordedTime As String = String.Empty
            If IsDBNull(srcReader(sRectimefield)) = False Then
                ' Only positive times are used. Zero or a negative value leaves the time empty, so
                ' the default midnight time is used.
                If srcReader(sRectimefield) > 0 Then
                    Dim dRecordedTime As Double = Val(srcReader(sRectimefield) & "")
                    sRecordedTime = dRecordedTime.ToString
                End If
            End If

            If String.IsNullOrEmpty(sRecordedTime) = False Then
                ' RecTime holds clock time as digits with no separator: 930 becomes "9:30" and
                ' 1145 becomes "11:45". Any other length, such as 45 or 12345, empties the time so
                ' that midnight is used.
                If sRecordedTime.Length = 3 Then
                    sRecordedTime = Strings.Left(sRecordedTime, 1) & ":" & Strings.Right(sRecordedTime, 2)
                ElseIf sRecordedTime.Length = 4 Then
                    sRecordedTime = Strings.Left(sRecordedTime, 2) & ":" & Strings.Right(sRecordedTime, 2)
                Else
                    sRecordedTime = String.Empty
                End If
            End If

            Dim sRecordedAmPm As String = String.Empty
            If String.IsNullOrEmpty(sRecordedTime) = False Then
                If IsDBNull(srcReader("RecAmpm")) = False Then
                    sRecordedAmPm = Trim(CType(srcReader("RecAmpm"), String))
                End If
                ' The marker is added only when a time was built. With RecAmpm "PM", "9:30"
                ' becomes "9:30 PM", and a null marker adds only the space.
                sRecordedTime = sRecordedTime & " " & sRecordedAmPm
            End If

            If String.IsNullOrEmpty(sRecordedTime) = False Then
                ' Example in a US culture: DateFiled 3/5/2001 with the time above gives "3/5/2001
                ' 9:30 PM". Without a usable time it gives "3/5/2001 12:00:00 AM".
                sRecordedDate = sRecordedDate & " " & sRecordedTime
            Else
                sRecordedDate = sRecordedDate & " " & sDefaultTimeValue
            End If

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.Date,
                                                .FieldName = "RecordDate",
                                                .SingleValue = sRecordedDate})

            'Get the returnTo name
            Dim sReturnToField As String = "RetNameLine1"
            Dim sReturnTo As String = String.Empty
            ' Each field-name check lets a mapping be switched off by setting its name to an empty
            ' string. Here the name is set, so the value is read.
            If String.IsNullOrEmpty(sReturnToField) = False Then
                If IsDBNull(srcReader(sReturnToField)) = False Then
                    sReturnTo = Trim(CType(srcReader(sReturnToField), String))
                End If

                dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                                                .FieldName = "ReturnTo",
                                                .SingleValue = sReturnTo})
            End If

            'Get the returnTo Address
            Dim sReturnToAddressField1 As String = "RetNameLine2"
            Dim sReturnToAddress1 As String = String.Empty
            Dim sReturnToAddressField2 As String = "RetNameLine3"
            Dim sReturnToAddress2 As String = String.Empty
            Dim sReturnToAddressField3 As String = "RetNameLine4"
            Dim sReturnToAddress3 As String = String.Empty
            Dim sReturnToCity As String = String.Empty

            If String.IsNullOrEmpty(sReturnToAddressField1) = False Then
                If IsDBNull(srcReader(sReturnToAddressField1)) = False Then
                    sReturnToAddress1 = Trim(CType(srcReader(sReturnToAddressField1), String))
                End If
            End If

            If String.IsNullOrEmpty(sReturnToAddressField2) = False Then
                If IsDBNull(srcReader(sReturnToAddressField2)) = False Then
                    sReturnToAddress2 = Trim(CType(srcReader(sReturnToAddressField2), String))
                End If
            End If

            If String.IsNullOrEmpty(sReturnToAddressField3) = False Then
                If IsDBNull(srcReader(sReturnToAddressField3)) = False Then
                    sReturnToAddress3 = Trim(CType(srcReader(sReturnToAddressField3), String))
                End If
            End If

            ' The last filled line becomes the city. If RetNameLine4 has text, it is the city and
            ' RetNameLine3 stays as address 2. If only RetNameLine3 has text, it becomes the city
            ' and address 2 is cleared. If neither has text, the city is empty.
            If String.IsNullOrEmpty(sReturnToAddress3) = False Then
                sReturnToCity = sReturnToAddress3
            ElseIf String.IsNullOrEmpty(sReturnToAddress2) = False Then
                'Ok, then use the address to instead of city
                sReturnToCity = sReturnToAddress2
                sReturnToAddress2 = String.Empty
            End If

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                                                .FieldName = "ReturnAdd1",
                                                .SingleValue = sReturnToAddress1})

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                                                .FieldName = "ReturnAdd2",
                                                .SingleValue = sReturnToAddress2})

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                                                .FieldName = "ReturnCity",
                                                .SingleValue = sReturnToCity})


            'Get the returnTo Zip
            Dim sReturnToZip As String = String.Empty
            Dim sReturnToZipField As String = "RetZip5"
            If String.IsNullOrEmpty(sReturnToZipField) = False Then
                If IsDBNull(srcReader(sReturnToZipField)) = False Then
                    sReturnToZip = Trim(CType(srcReader(sReturnToZipField), String))
                End If
            End If
            Dim sZip4 As String = String.Empty
            ' The four-digit suffix is added only when a five-digit zip exists: "12345" and "6789"
            ' give "12345-6789", while an empty RetZip5 stays empty whatever RetZip4 holds.
            If IsDBNull(srcReader("RetZip4")) = False Then
                If String.IsNullOrEmpty(sReturnToZip) = False Then
                    sZip4 = Trim(CType(srcReader("RetZip4"), String))
                    If String.IsNullOrEmpty(sZip4) = False Then
                        sReturnToZip = sReturnToZip & "-" & sZip4
                    End If
                End If
            End If

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                                .FieldName = "ReturnZip",
                                .SingleValue = sReturnToZip})


            'Get the user
            Dim sFieldName As String = ""
            Dim sUser As String = String.Empty
            Dim iUserid As Integer

            'This DB has the info in its core. needs to have the user id replaced using user id
            '  from SS please note.
            If String.IsNullOrEmpty(sFieldName) = False Then
                If IsDBNull(srcReader(sFieldName)) = False Then
                    sUser = srcReader(sFieldName) & String.Empty
                Else
                    sUser = "docupro"
                End If

                iUserid = GetUserID(conDest, sUser)

            Else
                sUser = "docupro"
                iUserid = 1
            End If

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.Numeric,
                                                .FieldName = "UserID",
                                                .SingleValue = iUserid})

            'Get the instrument code
            Dim sCodeField As String = "Code"
            Dim sCode As String = String.Empty
            If String.IsNullOrEmpty(sCodeField) = False Then
                If IsDBNull(srcReader(sCodeField)) = False Then
                    sCode = Trim(CType(srcReader(sCodeField), String))
                End If
            End If
            ' The trimmed code is also reused after the document is stored, to find or create the
            ' matching instrument.
            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.Numeric,
                                          .FieldName = "InstrumentCode",
                                          .SingleValue = sCode})


            'Get the instrument name
            Dim sNameField As String = ""
            Dim sName As String = String.Empty

            ' The name field is empty here, so no InstrumentName entry is added to the list at
            ' all.
            If String.IsNullOrEmpty(sNameField) = False Then
                If IsDBNull(srcReader(sNameField)) = False Then
                    sName = Trim(CType(srcReader(sNameField), String))
                End If
                dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                                          .FieldName = "InstrumentName",
                                          .SingleValue = sName})
            End If

            Dim sConsiderationField As String = "InstAmount"
            Dim sConsideration As String = String.Empty
            Dim decConsideration As Decimal = 0

            If String.IsNullOrEmpty(sConsiderationField) = False Then
                If IsDBNull(srcReader(sConsiderationField)) = False Then
                    sConsideration = Trim(CType(srcReader(sConsiderationField), String))
                    ' Val reads the leading numeric part of the text, so "1500.00" gives 1500 and
                    ' text that is not numeric gives 0.
                    decConsideration = CType(Val(sConsideration & String.Empty), Decimal)
                End If
            End If
            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.Numeric,
                                          .FieldName = "Consideration",
                                          .SingleValue = decConsideration})

            'Get the notes
            Dim sNotesField As String = "Notes"
            Dim sNotes As String = String.Empty
            Dim lNotesField As Integer = 0
            If String.IsNullOrEmpty(sNotesField) = False Then
                If IsDBNull(srcReader(sNotesField)) = False Then
                    lNotesField = CType(Val(srcReader(sNotesField) & ""), Integer)
                End If
            End If

            Dim dtAdditionalNotes As New DataTable
            ' OLE DB binds "?" placeholders by position, so the parameter name is not matched.
            ' Clearing the parameters first stops values from earlier rows from piling up.
            sCommand = "SELECT Note FROM none_INST_NOTES WHERE FeeNum = ?"
            srcCommand2.CommandText = sCommand
            srcCommand2.Parameters.Clear()
            srcCommand2.Parameters.AddWithValue("@FeeNum", sDocNumber)
            oda.SelectCommand = srcCommand2
            oda.Fill(dtAdditionalNotes)

            'Add additional notes to sNotes
            For Each drAdditionalNotes In dtAdditionalNotes.Rows
                ' Note rows are joined with line breaks in the order they are returned: rows "A"
                ' and "B" give "A", a newline, then "B". With no rows, Notes stays an empty
                ' string.
                If String.IsNullOrEmpty(sNotes) = False Then
                    sNotes = sNotes & Environment.NewLine
                    sNotes = sNotes & drAdditionalNotes("Note")
                Else
                    sNotes = drAdditionalNotes("Note") & ""
                End If
            Next

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.String,
                                                .FieldName = "Notes",
                                                .SingleValue = sNotes})

            'Get the pages
            Dim sPagesfieldname As String = ""
            ' No pages field is mapped, so every document is stored with 1 page.
            Dim iPages As Integer = 1
            If String.IsNullOrEmpty(sPagesfieldname) = False Then
                If IsDBNull(srcReader(sPagesfieldname)) = False Then
                    iPages = CType(Val(srcReader(sPagesfieldname) & String.Empty), Integer)
                End If
            End If

            'Get the ReturnDate
            Dim sRetDateField As String = "RetDate"
            Dim sReturnDate As String = String.Empty
            Dim dtCleanedReturnDate As Nullable(Of Date) = Nothing
            If String.IsNullOrEmpty(sRetDateField) = False Then
                If IsDBNull(srcReader(sRetDateField)) = False Then
                    ' Only values that IsDate accepts become a return date. Anything else leaves
                    ' an empty string for Clean to receive.
                    If IsDate(srcReader(sRetDateField)) = True Then
                        sReturnDate = DateValue(CStr(srcReader(sRetDateField)))
                    End If

                End If
            End If

            dirtyItems.Add(New DirtyFieldData With {.DataType = ConvertedDataType.Date,
                                                .FieldName = "ReturnDate",
                                                .SingleValue = sReturnDate})

            ' Clean turns the raw, typed field entries into the CleanedUpDocument whose properties
            ' fill the receipt and the document below.
            cleanDoc = DocumentTextCleaner.Clean(dirtyItems)
#End Region

            ' Shows progress for each row. The DoEvents call at the end of the loop lets the form
            ' repaint it.
            UpdateStatus("Converting doc " & sDocNumber, False)

            Dim decTotalFee As Decimal = 0
            Dim decFee As Decimal = 0
            If IsDBNull(srcReader("Fee")) = False Then
                decFee = CType(Val(srcReader("Fee") & ""), Decimal)
            End If

            Dim decRecFee As Decimal = 0
            If IsDBNull(srcReader("RecFee")) = False Then
                decRecFee = CType(Val(srcReader("RecFee") & ""), Decimal)
            End If

            Dim decStateFee As Decimal = 0
            If IsDBNull(srcReader("StateFee")) = False Then
                decStateFee = CType(Val(srcReader("StateFee") & ""), Decimal)
            End If

            ' The three fees are summed, with null fees counted as zero: Fee 10, RecFee 5 and
            ' StateFee 2.50 give a total of 17.50.
            decTotalFee = decFee + decRecFee + decStateFee

            'Create the receipt and the receipt items
            Dim lReceiptID As Integer = 0
            Dim sReceiptNumber As String = String.Empty

            ' A receipt is created only for a positive total. Otherwise lReceiptID stays 0 on the
            ' document and no receipt items or transactions are written.
            If decTotalFee > 0 Then

                Dim ireceiptcount As Integer
                ireceiptcount = GetReceiptCount(conDest) + 1
                ' The next number is the current receipt count plus one, padded to six digits: a
                ' count of 41 gives "CO000042".
                sReceiptNumber = "CO" & ireceiptcount.ToString.PadLeft(6, "0"c)

                Dim NewReceipt As New Domain.Receipt

                With NewReceipt

                    .ReceiptNumber = sReceiptNumber
                    ' The receipt takes the cleaned recorded date and time rather than the current
                    ' time.
                    .ReceiptDateTime = cleanDoc.RecordDateTime

                    .Memo = String.Empty
                    .CustomeriD = 0
                    .CustomerName = String.Empty
                    .Amount = decTotalFee
                End With

                DataController.Receipt.StoreReceipt(NewReceipt)

                ' IDENT_CURRENT returns the last identity generated for the Receipts table. It is
                ' read right after the store so that the document and its receipt item can
                ' reference the new receipt.
                sCommand = "SELECT IDENT_CURRENT('Receipts')"
                destCommand.CommandText = sCommand
                lReceiptID = CType(Val(destCommand.ExecuteScalar & ""), Integer)

            End If

            'Store the document
            Dim dtCreated As Date

            ' This is the dtCreated date. Use Local Date/Time instead.
            dtCreated = Now.Date + Now.TimeOfDay

            Dim dtModified As Date = Now.Date + Now.TimeOfDay

            Dim lngModifiedCount As Integer = 0

            Dim listOfDocuments = New List(Of Domain.Document)()

            Dim validatedDate As Nullable(Of Date)

            ' The document combines cleaned values with fixed defaults. validatedDate is never
            ' assigned, so DateValidated is left without a value.
            Dim newDoc As Domain.Document =
                    New Domain.Document With {.DocNum = cleanDoc.DocNumber,
                             .DocDate = cleanDoc.DocDate,
                             .RecDateTime = CType(cleanDoc.RecordDateTime, DateTime),
                             .DeptID = iDepartment,
                             .Consideration = cleanDoc.Consideration,
                            .Notes = cleanDoc.Notes,
                            .CreatorID = cleanDoc.UserID,
                                 .DateCreated = dtCreated,
                             .DateModified = dtModified,
                             .DateReturned = cleanDoc.ReturnDate,
                             .DateValidated = validatedDate,
                             .Pages = iPages,
                             .CustID = 0,
                             .UCCDesc = String.Empty,
                             .ReturnTo = cleanDoc.ReturnTo,
                             .ReturnAddress1 = cleanDoc.ReturnAdd1,
                             .ReturnAddress2 = cleanDoc.ReturnAdd2,
                             .ReturnCity = cleanDoc.ReturnCity,
                             .ReturnState = String.Empty,
                             .ReturnZip = cleanDoc.ReturnZip,
                             .FileNumber = String.Empty,
                             .OldDocNumber = String.Empty,
                             .Paid = CDec(0),
                             .eVendorID = 0,
                             .ReceivedFrom = String.Empty,
                             .TitleNumber = String.Empty,
                             .ReleasedBy = String.Empty,
                          .ReceiptID = lReceiptID
                             }

            listOfDocuments.Add(newDoc)
            ' The document must be stored before its ID is read back. The event logs, instrument
            ' link, receipt item and transactions all depend on that ID.
            DataController.Documents.StoreDocument(newDoc)

            sCommand = "SELECT IDENT_CURRENT('Documents')"
            destCommand.CommandText = sCommand
            Dim lDocId As Integer = CType(Val(destCommand.ExecuteScalar & ""), Integer)

            'Add event logs
            Dim listOfEventLogs As New List(Of EventLog)
            ' The Converted entry's time is built by formatting the current time and date as text
            ' and parsing them back with CDate.
            eventLog = New EventLog With {.Title = "Converted", .Details =
            String.Concat("Document ", sDocNumber, " was converted into Document Pro.")}
            With eventLog
                .ItemType = 2
                .EventDateTime = CDate(Now.ToLongTimeString & " " & Now.ToShortDateString)
                .UserID = 1
                .ItemID = lDocId
                .WorkStation = GetMachineName()

            End With
            listOfEventLogs.Add(eventLog)

            eventLog = New EventLog With {.Title = "Created", .Details =
             String.Concat("Document ", sDocNumber, " created.")}
            With eventLog
                .ItemType = 2
                .EventDateTime = dtCreated
                .ItemID = lDocId
                .UserID = 1
                .WorkStation = GetMachineName()

            End With
            listOfEventLogs.Add(eventLog)
            ' lngModifiedCount stays 0 in this method, so the Modified entry is not added.
            If lngModifiedCount > 0 Then
                eventLog = New EventLog With {.Title = "Modified", .Details =
                String.Concat("Document ", sDocNumber, " was modified.")}
                With eventLog
                    .ItemType = 2
                    .EventDateTime = dtCreated
                    .ItemID = lDocId
                    .UserID = 1
                    .WorkStation = String.Empty
                End With
                listOfEventLogs.Add(eventLog)
            End If
            ' All of the row's event logs are stored together, once the document ID is known.
            ConversionStorage.DataController.EventLogProvider.StoreEventLogs(listOfEventLogs)

            'Get the instrument id
            Dim iInstrumentID As Integer = GetInstIDByCode(conDest, sCode)

            ' This finds or creates the instrument. A missing code is stored as a new instrument
            ' that uses the code for both its name and its code, then looked up again to get its
            ' ID, and a log entry records the addition.
            If iInstrumentID = 0 Then
                'Add a new instrument
                Dim instrument = New Domain.Instrument With {.Name = sCode, .Code = sCode, .BookTypeID = Domain.InstrumentTypes.NONE, .Party1 = String.Empty, .Party2 = String.Empty}
                DataController.Instruments.StoreInstrument(instrument)
                iInstrumentID = GetInstIDByCode(conDest, sCode)
                WriteLogEntry(sDocNumber & "> Instrument not found. Added new instrument using code " & sCode & " for the name and code fields.")

            End If

            'Obtain the book and page information so that we can add it to the docinstruments table.

            Dim sBook As String = ""
            Dim sPage As String = ""


            ' Book and Page are trimmed text and stay empty when null. They are stored on the
            ' document-instrument link, not on the document.
            If IsDBNull(srcReader("Book")) = False Then
                sBook = Trim(CType(srcReader("Book"), String))
            End If


            If IsDBNull(srcReader("Page")) = False Then
                sPage = Trim(CType(srcReader("Page"), String))
            End If


            'Store the document in the DocInstruments table
            Dim newdocinst As DocumentInstrument = New DocumentInstrument With {.DocumentId = lDocId, .InstrumentId = iInstrumentID, .Book = sBook, .Page = sPage}
            ' This links the new document to its instrument, so both lDocId and iInstrumentID must
            ' already be resolved.
            DataController.DocumentInstruments.StoreDocumentInstrument(newdocinst)

            If decTotalFee > 0 Then

                'Then add the receipt items 
                Dim listOfReceiptItems = New List(Of ReceiptItem)

                ' A single receipt item carries the whole fee total for this document and its
                ' instrument.
                Dim newreceiptitem As ReceiptItem = New ReceiptItem With {.ReceiptID = lReceiptID, .DocID = lDocId, .InstrumentID = iInstrumentID, .ChargeTotal = decTotalFee}
                listOfReceiptItems.Add(newreceiptitem)
                DataController.ReceiptItem.StoreReceiptItems(listOfReceiptItems)

                sCommand = "SELECT IDENT_CURRENT('ReceiptItems')"
                destCommand.CommandText = sCommand
                ' The new receipt item ID ties both transactions below to that item.
                Dim nReceiptItemID As Integer = CType(destCommand.ExecuteScalar, Integer)

                Dim listOfTransactions = New List(Of Transaction)()

                'Add new Receipt Transactions
                Dim trans1 As Transaction = New Transaction With {.ReceiptID = lReceiptID, .ReceiptItemID = nReceiptItemID, .DocID = lDocId, .AccountID = 1, .Amount = decTotalFee * -1, .PaymentType = "Charge"}

                listOfTransactions.Add(trans1)

                ' The charge of the negative total against account 1 and this cash entry of the
                ' positive total against account 0 net to zero: 17.50 gives -17.50 and 17.50.
                trans1 = New Transaction With {.ReceiptID = lReceiptID, .ReceiptItemID = nReceiptItemID, .DocID = lDocId, .AccountID = 0, .Amount = decTotalFee, .PaymentType = "Cash"}

                listOfTransactions.Add(trans1)

                DataController.Transaction.StoreTransactions(listOfTransactions)

            End If

            ' This processes pending window messages between rows, so the status text updates and
            ' the form stays responsive during a long run.
            Application.DoEvents()

        Loop

        ' The reader is closed once every row has been converted. This frees conSrc for other
        ' commands.
        srcReader.Close()
        srcCommand.Dispose()
        destCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Its Text names the destination department. An empty value stops ConvertDocs before any
    ''' conversion.
    ''' </summary>
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox

End Class
