' Moves legacy data read through ODBC from delimited text tables into the destination databases,
' with one conversion per public method. Customers go to an OLE DB connection, while party
' addresses, related documents, assessor numbers and page images go to a SQL Server connection.
' Each method streams its source rows with a data reader or a filled table and normalizes numeric
' document numbers. It resolves destination IDs through GetDocID and related lookups and writes
' rows with one reused command. Skipped or failing rows are logged through WriteLogEntry and
' progress is reported through UpdateStatus, while the image conversion also moves TIF files into
' a dated folder tree and records each page through ConversionStorage.
Imports ConversionStorage
Imports System.IO
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mTimestamp As DateTime

    ''' <summary>
    ''' Reads every customer row from the source text table and writes two rows per customer, one
    ''' into Customers and one into PartyLookup. There is no row-level error handling, so a failed
    ''' insert ends the whole conversion with the earlier rows already written.
    ''' </summary>
    Public Sub ConvertCustomers(ByVal conSrc As OdbcConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim sql As String

        Dim SourceCmd As New OdbcCommand
        Dim DestCmd As New OleDbCommand

        'connect command objects and adapters to their respective connections
        SourceCmd.Connection = conSrc
        DestCmd.Connection = conDest

        Dim dr As OdbcDataReader

        Dim zip As String

        Dim custCode As String
        Dim custName As String
        Dim address1 As String
        Dim address2 As String
        Dim city As String
        Dim state As String

        sql = "SELECT * FROM rcabr.txt"

        SourceCmd.CommandText = sql
        dr = SourceCmd.ExecuteReader()

        While dr.Read()

            ' Appending an empty string turns a DBNull column into an empty string, so these
            ' fields never hold Nothing.
            custName = dr("CustName") & ""
            address1 = dr("Address1") & ""
            address2 = dr("Address2") & ""
            city = dr("City") & ""
            state = dr("State") & ""

            ' Zip is trimmed, and Trim would fail on DBNull, so the null case is handled
            ' separately.
            If dr("Zip") IsNot System.Convert.DBNull Then
                zip = Trim(dr("Zip")) & ""
            Else
                zip = ""
            End If

            ' A nine-character zip is reformatted as ZIP+4, e.g. 123456789 becomes 12345-6789. A
            ' zip of five characters or fewer is kept, and any other longer length, such as seven
            ' characters, is logged and kept unchanged.
            If zip.Length > 5 Then
                If zip.Length = 9 Then
                    zip = zip.Substring(0, 5) & "-" & Microsoft.VisualBasic.Right(zip, 4)
                Else
                    WriteLogEntry("Invalid zip code " & zip & " for " & custName)
                End If
            End If

            ' The customer code keeps its full trimmed length for ExternalID in Customers and is
            ' shortened only after that insert.
            custCode = Trim(dr("CustCode") & "")

            UpdateStatus("Converting customer " & custName, False)

            ' New customers start with zero credit and debit, and with Active and
            ' PrintReturnLabels set to 1.
            sql = "INSERT INTO Customers ([Name], [Address1], [Address2], [City], [State], [Zip], [Credit], [Debit], [Active], [PrintReturnLabels], [ExternalID] )" & _
                " VALUES ('" & SqlSafe(custName) & "', '" & SqlSafe(address1) & "', '" & SqlSafe(address2) & "', '" & SqlSafe(city) & "', '" & SqlSafe(state) & "', '" & SqlSafe(zip) & "', " & 0 & ", " & 0 & ", " & 1 & ", " & 1 & ", '" & SqlSafe(custCode) & "')"

            DestCmd.CommandText = sql
            DestCmd.ExecuteNonQuery()

            'add partycode
            If custCode.Length > 6 Then
                ' PartyLookup gets at most six characters, e.g. ABCDEFGH is stored as ABCDEF,
                ' while Customers has already received the full code.
                WriteLogEntry("Truncated PartyCode " & custCode & " for " & custName & " to six characters")
                custCode = custCode.Substring(0, 6)
            End If

            sql = "INSERT INTO PartyLookup ([PartyName], [Address1], [Address2], [City], [State], [Zip], [PartyCode] )" & _
                " VALUES ('" & SqlSafe(custName) & "', '" & SqlSafe(address1) & "', '" & SqlSafe(address2) & "', '" & SqlSafe(city) & "', '" & SqlSafe(state) & "', '" & SqlSafe(zip) & "', '" & SqlSafe(custCode) & "')"

            ' The same command object is reused, and only its text changes between the two
            ' inserts.
            DestCmd.CommandText = sql
            DestCmd.ExecuteNonQuery()


        End While

        dr.Close()
        SourceCmd.Dispose()
        DestCmd.Dispose()

    End Sub

    ''' <summary>
    ''' Adds a PartyAddresses row for each source address row, keyed by the destination party found
    ''' for the row's document and GRec value. Unlike ConvertCustomers, insert failures are logged
    ''' per row and the loop continues.
    ''' </summary>
    Public Sub ConvertPartyAddresses(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
        Dim sql As String
        Dim SourceCmd As New Odbc.OdbcCommand
        Dim DestCmd As New SqlCommand
        Dim SourceAdapter As New Odbc.OdbcDataAdapter
        Dim dr As Odbc.OdbcDataReader
        Dim rtVal As Double
        Dim dt As New DataTable

        Dim address1 As String
        Dim address2 As String
        Dim city As String
        Dim state As String
        Dim zip As String
        Dim docNumber As String
        Dim partyID As Integer

        Dim DocID As Integer
        Dim gflag As Integer
        Dim grec As Integer

        'connect command objects and adapters to their respective connections
        SourceCmd.Connection = conSrc
        DestCmd.Connection = conDest

        sql = "SELECT * FROM rcgrna.txt"

        SourceCmd.CommandText = sql
        dr = SourceCmd.ExecuteReader()

        While dr.Read()
            docNumber = dr("DocNumber") & ""

            ' Numeric document numbers are normalized through Val before lookup, e.g. 00123
            ' becomes 123 and 12.50 becomes 12.5, while non-numeric numbers pass through
            ' unchanged.
            If IsNumeric(docNumber) Then
                rtVal = Val(docNumber & "")
                docNumber = rtVal.ToString
            End If

            DocID = GetDocID(conDest, docNumber)
            ' Val turns blank or non-numeric text into 0 rather than failing.
            gflag = Val(dr("GFlag") & "")
            grec = Val(dr("GRec") & "")

            partyID = GetPartyID(conDest, DocID, grec)

            ' Each address column is trimmed, and DBNull is mapped to an empty string before the
            ' value is used.
            If dr("Addr1") IsNot System.Convert.DBNull Then
                address1 = Trim(dr("Addr1")) & ""
            Else
                address1 = ""
            End If

            If dr("Addr2") IsNot System.Convert.DBNull Then
                address2 = Trim(dr("Addr2")) & ""
            Else
                address2 = ""
            End If

            If dr("City") IsNot System.Convert.DBNull Then
                city = Trim(dr("City")) & ""
            Else
                city = ""
            End If

            If dr("State") IsNot System.Convert.DBNull Then
                state = Trim(dr("State")) & ""
            Else
                state = ""
            End If

            If dr("Zip") IsNot System.Convert.DBNull Then
                zip = Trim(dr("Zip")) & ""
            Else
                zip = ""
            End If

            ' A nine-character zip becomes ZIP+4 as in ConvertCustomers, and other lengths are
            ' kept here without a log entry.
            If zip.Length > 5 Then
                If zip.Length = 9 Then
                    zip = zip.Substring(0, 5) & "-" & Microsoft.VisualBasic.Right(zip, 4)
                End If
            End If

            UpdateStatus("Converting party addresses for doc " & docNumber, False)

            ' For an Integer, Nothing is 0, so this tests for a nonzero party ID, and a zero ID is
            ' logged as a document with no grantee.
            If Not (partyID = Nothing) Then

                ' A row is written only when at least one of the address lines, city or state is
                ' non-empty.
                If ((address1 & address2 & city & state) <> "" And (zip <> "" Or zip <> "00000-0000")) Then
                    sql = "INSERT INTO PartyAddresses ([PartyID], [Address1], [Address2], [City], [State], [Zip])" & _
                        " VALUES (" & partyID & ", '" & SqlSafe(address1) & "', '" & SqlSafe(address2) & "', '" & SqlSafe(city) & "', '" & SqlSafe(state) & "', '" & SqlSafe(zip) & "')"

                    DestCmd.CommandText = sql
                    ' Each failing insert is logged with its document number and the loop goes on.
                    Try
                        DestCmd.ExecuteNonQuery()
                    Catch ex As Exception
                        WriteLogEntry(docNumber & "> exception occurred writing party address: " & ex.Message)
                    End Try
                End If
            Else
                WriteLogEntry("Document " & docNumber & " had no grantee in Document Pro.")
            End If

        End While

        dr.Close()
        SourceCmd.Dispose()
        DestCmd.Dispose()
    End Sub

    ''' <summary>
    ''' Links documents to related documents from the source cross-reference table, writing one
    ''' RelatedDocs row per distinct document and related-number pair whose own document is found in
    ''' the destination.
    ''' </summary>
    Public Sub ConvertRelatedDocs(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
        Dim sql As String
        Dim SourceCmd As New Odbc.OdbcCommand
        Dim RelatedCmd As New Odbc.OdbcCommand
        Dim DestCmd As New SqlCommand
        Dim SourceAdapter As New Odbc.OdbcDataAdapter
        Dim dr As Odbc.OdbcDataReader
        Dim rtVal As Double
        Dim dt As New DataTable

        Dim DocID As Integer
        Dim relatedDocID As Integer
        Dim relatedDocNumber As String
        Dim DocNumber As String


        'connect command objects and adapters to their respective connections
        SourceCmd.Connection = conSrc
        RelatedCmd.Connection = conSrc
        DestCmd.Connection = conDest

        sql = "SELECT DISTINCT DocNumber, RelatedDocNum FROM rcxrf.txt"

        SourceCmd.CommandText = sql
        dr = SourceCmd.ExecuteReader()

        While dr.Read()
            DocNumber = Trim(dr("DocNumber")) & ""
            If IsNumeric(DocNumber) Then
                rtVal = Val(DocNumber & "")
                DocNumber = rtVal.ToString
            End If

            ' A missing related number becomes an empty string, which is still passed to GetDocID
            ' below.
            If Not dr("RelatedDocNum") Is System.Convert.DBNull Then
                relatedDocNumber = Trim(dr("RelatedDocNum")) & ""
                If IsNumeric(relatedDocNumber) Then
                    rtVal = Val(relatedDocNumber & "")
                    relatedDocNumber = rtVal.ToString
                End If
            Else
                relatedDocNumber = ""
            End If


            'if the related doc is a full number and exists in the system, then don't use the inst_info.

            DocID = GetDocID(conDest, DocNumber)
            ' Both numbers are resolved in the destination, and a result above 0 counts as found.
            relatedDocID = GetDocID(conDest, relatedDocNumber)

            ' When the related document resolves, its number text is blanked so the row links by
            ' ID only. When it does not resolve, the row keeps the number text together with
            ' whatever ID the lookup returned.
            If relatedDocID > 0 Then
                relatedDocNumber = ""
            End If

            UpdateStatus("Converting related docs " & DocNumber, False)

            ' Rows whose own document is not found are only logged, with the related number as it
            ' stands at this point.
            If DocID > 0 Then

                ' New links start with PartialRelease, FullRelease and Released all set to 0.
                sql = "INSERT INTO RelatedDocs ([RelatedDocID], [DocID], [RelatedDocNumber], [PartialRelease], [FullRelease], [Released])" & _
                    "VALUES (" & relatedDocID & ", " & DocID & ", @RelatedDocNumber, " & 0 & ", " & 0 & ", " & 0 & ")"

                DestCmd.CommandText = sql
                ' Parameters are cleared on every pass because the same command is reused, and
                ' adding @RelatedDocNumber again without clearing would leave two parameters of
                ' that name.
                DestCmd.Parameters.Clear()
                DestCmd.Parameters.AddWithValue("@RelatedDocNumber", relatedDocNumber)

                DestCmd.ExecuteNonQuery()
            Else
                WriteLogEntry("DocNumber " & DocNumber & " no document found for related doc " & relatedDocNumber & ".")
            End If
        End While

        dr.Close()
        DestCmd.Dispose()
        SourceCmd.Dispose()
    End Sub

    ''' <summary>
    ''' Attaches parcel numbers from the source parcel table to their destination documents as
    ''' AssessorNumbers rows with FromReceipt set to 0, reading each distinct document and parcel
    ''' pair once.
    ''' </summary>
    Public Sub ConvertAssessorNumbers(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
        Dim sql As String
        Dim SourceCmd As New Odbc.OdbcCommand
        Dim RelatedCmd As New Odbc.OdbcCommand
        Dim DestCmd As New SqlCommand
        Dim SourceAdapter As New Odbc.OdbcDataAdapter
        Dim dr As Odbc.OdbcDataReader
        Dim rtVal As Double
        Dim dt As New DataTable

        Dim DocID As Integer
        Dim DocNumber As String
        Dim ParcelNumber As String

        'connect command objects and adapters to their respective connections
        SourceCmd.Connection = conSrc
        RelatedCmd.Connection = conSrc
        DestCmd.Connection = conDest

        sql = "SELECT DISTINCT DocNumber, Parcel FROM rcpcl.txt"

        SourceCmd.CommandText = sql
        dr = SourceCmd.ExecuteReader()

        While dr.Read()
            DocNumber = Trim(dr("DocNumber")) & ""
            If IsNumeric(DocNumber) Then
                rtVal = Val(DocNumber & "")
                DocNumber = rtVal.ToString
            End If

            ParcelNumber = dr("Parcel") & ""

            DocID = GetDocID(conDest, DocNumber)

            UpdateStatus("Converting assessor numbers for doc " & DocNumber, False)

            ' Val reads only the leading number, so parcels whose leading numeric value is zero
            ' are skipped without a log entry. For example, blank, 000-00 and ABC are skipped,
            ' while 12-345 is kept and stored as its full text.
            If Val(ParcelNumber & "") <> 0 Then
                If DocID > 0 Then
                    sql = "INSERT INTO AssessorNumbers (DocID, AssessorNumber, FromReceipt) VALUES (" & DocID & ", @AssessorNumber, " & 0 & ")"

                    DestCmd.CommandText = sql
                    DestCmd.Parameters.Clear()
                    ' The parcel text goes in as a parameter, and the Clear above keeps exactly
                    ' one parameter per execution on the reused command.
                    DestCmd.Parameters.AddWithValue("@AssessorNumber", ParcelNumber)

                    DestCmd.ExecuteNonQuery()
                Else
                    WriteLogEntry("DocNumber " & DocNumber & " no document found for parcel " & ParcelNumber & ".")
                End If
            End If

        End While

        dr.Close()
        DestCmd.Dispose()
        SourceCmd.Dispose()
    End Sub

    ''' <summary>
    ''' Imports page images for every index file with the .000 extension found under the source
    ''' image folder. It reads each index through the text driver, numbers the pages of each
    ''' document and moves each matching TIF into a department and date folder under the Images
    ''' folder. It then stores an image record for each moved page.
    ''' </summary>
    Public Sub ConvertImagesQuateVex(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)
        Dim SourceCmd As New Odbc.OdbcCommand
        Dim DestCmd As New SqlCommand

        Dim SourceAdapter As New Odbc.OdbcDataAdapter

        Dim imgDir As DirectoryInfo
        Dim tifDir As DirectoryInfo
        Dim srcFile As FileInfo
        Dim srcImagePath As String

        Dim dt As New DataTable

        SourceCmd.Connection = conSrc
        DestCmd.Connection = conDest
        ' mWarning is reset here and set only when no department is chosen, so it shows whether
        ' this run stopped early.
        mWarning = False

        Dim DocID As Integer, DepartmentID As Integer

        Dim department As String, pageFileName As String
        Dim docNumber As String, previousDocNumber As String
        Dim paddedID As String
        Dim pageNumber As Integer
        Dim imgName As String
        Dim commandText As String

        Dim root As String
        Dim txtFileName As String
        Dim dirDate As DateTime
        Dim strDate As String
        Dim dirName As String
        Dim imagePath As String


        Dim docImportFilePath As String

        Dim schemaIni As String

        srcImagePath = txtSrcImages.Text
        ' A trailing backslash is ensured because the schema.ini path is built by plain
        ' concatenation.
        If Not srcImagePath.EndsWith("\") Then
            srcImagePath = srcImagePath & "\"
        End If

        'select resource path from db
        commandText = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        DestCmd.CommandText = commandText

        ' The Images root comes from the resource_path option in the destination Options table.
        root = DestCmd.ExecuteScalar & "\Images\"

        department = cboDepartments.Text & String.Empty
        ' Without a department the method warns and returns before touching any file.
        If String.IsNullOrEmpty(department) Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
            Return
        End If

        DepartmentID = GetDepartmentID(conDest, department)

        'DB import image file creator
        imgDir = New DirectoryInfo(srcImagePath)

        For Each srcFile In imgDir.GetFiles("*.000", SearchOption.AllDirectories)

            ' TIF files are looked up in the top level of the source folder itself, not in the
            ' subfolder where the index file was found.
            docImportFilePath = imgDir.FullName

            txtFileName = srcFile.Name
            ' The copy read by the text driver is named after the index file up to its first dot,
            ' e.g. IDX001.000 becomes IDX001.txt.
            txtFileName = Microsoft.VisualBasic.Left(txtFileName, txtFileName.IndexOf(".") + 1) & "txt"


            ' schema.ini is rewritten for each index file with a section for that file only. It
            ' describes an 18-column comma-delimited layout with no header row, and only
            ' DocNumber, Created and FileName are read below.
            schemaIni = "[" & txtFileName & "]" & vbNewLine
            schemaIni = schemaIni & "Format=Delimited(,)" & vbNewLine
            schemaIni = schemaIni & "TextDelimiter=" & Chr(34) & "" & vbNewLine
            schemaIni = schemaIni & "ColNameHeader=False" & vbNewLine
            schemaIni = schemaIni & "Col1=Field1 Text" & vbNewLine
            schemaIni = schemaIni & "Col2=Field2 Text" & vbNewLine
            schemaIni = schemaIni & "Col3=DocNumber Text" & vbNewLine
            schemaIni = schemaIni & "Col4=Field4 Text" & vbNewLine
            schemaIni = schemaIni & "Col5=Book Text" & vbNewLine
            schemaIni = schemaIni & "Col6=Field6 Text" & vbNewLine
            schemaIni = schemaIni & "Col7=Page Text" & vbNewLine
            schemaIni = schemaIni & "Col8=Field8 Text" & vbNewLine
            schemaIni = schemaIni & "Col9=Field9 Text" & vbNewLine
            schemaIni = schemaIni & "Col10=Field10 Text" & vbNewLine
            schemaIni = schemaIni & "Col11=Field11 Text" & vbNewLine
            schemaIni = schemaIni & "Col12=Field12 Text" & vbNewLine
            schemaIni = schemaIni & "Col13=Field13 Text" & vbNewLine
            schemaIni = schemaIni & "Col14=Field14 Text" & vbNewLine
            schemaIni = schemaIni & "Col15=Field15 Text" & vbNewLine
            schemaIni = schemaIni & "Col16=Field16 Text" & vbNewLine
            schemaIni = schemaIni & "Col17=Created Text" & vbNewLine
            schemaIni = schemaIni & "Col18=FileName Text" & vbNewLine & vbNewLine
            ' The text driver reads the column names and the header setting from schema.ini beside
            ' the copy.
            File.WriteAllText(srcImagePath & "schema.ini", schemaIni)


            ' An existing copy is reused rather than overwritten, so a .txt left from an earlier
            ' run is read as it is.
            If Not File.Exists(srcImagePath & "\" & txtFileName) Then
                srcFile.CopyTo(srcImagePath & "\" & txtFileName)
            End If

            commandText = "SELECT * FROM " & txtFileName
            SourceCmd.CommandText = commandText

            SourceAdapter.SelectCommand = SourceCmd

            ' Each index file is read into an empty table, so earlier files' rows are not taken again.
            dt.Clear()
            SourceAdapter.Fill(dt)

            For Each dr In dt.Rows

                pageFileName = dr("FileName")
                docNumber = dr("DocNumber")
                ' Page numbers restart at 1 whenever the document number differs from the previous
                ' row. previousDocNumber is not reset between index files, so a document
                ' continuing at the start of the next file keeps counting.
                If Not docNumber = previousDocNumber Then
                    pageNumber = 0
                End If

                DocID = GetDocID(conDest, docNumber)

                pageNumber = pageNumber + 1
                ' Page 3 of document 123 is padded to 0003, giving the name 123-0003.tif.
                paddedID = pageNumber.ToString().PadLeft(4, "0"c)

                imgName = docNumber & "-" & paddedID & ".tif"

                tifDir = New DirectoryInfo(docImportFilePath)

                ' Created is expected as eight digits, e.g. 20030415 becomes 2003-04-15 and then
                ' the folder part 2003\Apr\15 under the department, with the month abbreviation
                ' taken from the current culture.
                strDate = dr("Created") & String.Empty
                If Not String.IsNullOrEmpty(strDate) Then
                    'make it a real date like so: YYYY-MM-DD
                    strDate = Microsoft.VisualBasic.Left(strDate, 4) & "-" & strDate.Substring(4, 2) & "-" & Microsoft.VisualBasic.Right(strDate, 2)

                    ' A row with no Created date keeps the previous row's folder date.
                    dirDate = DateValue(strDate)
                End If
                ' The doubled backslashes in the format string produce literal folder separators
                ' between the year, abbreviated month and day.
                imagePath = department & "\" & Format(dirDate, "yyyy\\MMM\\dd")

                dirName = root & imagePath
                ' The target folder is created on demand for each row.
                If Not Directory.Exists(dirName) Then
                    Directory.CreateDirectory(dirName)
                End If

                ' Each row scans the folder's TIF files and handles only the first one whose name
                ' equals the row's FileName. A row with no match moves nothing and logs nothing,
                ' though its page number is still used up.
                For Each img As FileInfo In tifDir.GetFiles("*.TIF", SearchOption.TopDirectoryOnly)

                    UpdateStatus("Converting images for document " & docNumber, False)

                    If img.Name = pageFileName Then
                        'move image to appropriate directory
                        Try
                            ' The file is moved before the record is stored, so a failed move
                            ' leaves no image record, while a failure during storing leaves the
                            ' file already moved.
                            File.Move(img.FullName, dirName & "\" & imgName)
                            Dim appImg As New ConversionStorage.Domain.Image
                            appImg.DocID = DocID
                            appImg.RelativePath = imagePath
                            appImg.FileName = imgName
                            appImg.PageNumber = pageNumber

                            ConversionStorage.DataController.Images.StoreImage(appImg)
                        Catch ex As Exception
                            WriteLogEntry(imgName & " exception occurred working with image: " & ex.Message)
                        End Try

                        Exit For

                    End If

                Next

                ' The document number is remembered after the row so the next row can tell whether
                ' a new document has started.
                previousDocNumber = docNumber
            Next

        Next

    End Sub

End Class
