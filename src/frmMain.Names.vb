Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class frmMain
    Inherits Form
#Region "Name Conversion"
    ''' <summary>
    ''' Converts every source name row into Party and Legal records for its document. Each row has
    ''' up to 15 name columns, and each column has a type code. The code says whether the text is a
    ''' grantor, a grantee, a legal description, or the continuation of one of those. Parties and
    ''' legals are handed to the store calls for each row before the next row is read, so if a later
    ''' row fails, the earlier rows have already been passed on. conSrc must already be open,
    ''' because ExecuteReader needs an open connection. Neither connection is closed here; both
    ''' belong to the caller.
    ''' </summary>
    Public Sub ConvertNames(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)
        ' cmdSource carries the single source query and is bound to conSrc just below. Both the
        ' adapter and the reader execute it, so its CommandText must be in place before either one
        ' runs. The same object is disposed at the end of the method, after the reader it produced
        ' has been closed.
        Dim cmdSource As New OleDbCommand
        Dim cmdDest As New SqlCommand
        Dim daNames As New OleDbDataAdapter
        ' drNames is never created with New; it gets its value from ExecuteReader. Every field in
        ' the loop is read from it by column name, so a source table without a looked-up column
        ' raises an exception at the first row that reads it. Name, Names0, FeeNum and DateFiled
        ' are read for every row. A NameTypeN column is read only when its name is not null, so a
        ' missing type column can fail partway through, after earlier rows were stored.
        Dim drNames As OleDbDataReader
        Dim dtNames As New DataTable
        Dim lstParties As New List(Of ConversionStorage.Domain.Party)
        Dim lstGrantees As New List(Of ConversionStorage.Domain.Party)

        ' ExecuteReader needs this binding to the open conSrc. While the reader is open, OleDb
        ' keeps that connection busy serving it. No other command can run on conSrc until drNames
        ' is closed near the end of the method.
        cmdSource.Connection = conSrc
        cmdDest.Connection = conDest
        ' mWarning is cleared first so a value left from an earlier run cannot remain. It is set
        ' to True only when the run stops because no department was chosen.
        mWarning = False

        ' With an empty department box the method returns before any query runs, so nothing is
        ' read or written.
        If cboDepartments.Text = "" Then
            ' MessageBox.Show is modal, so the method waits here until the user dismisses the box.
            ' Only then is mWarning raised and the method left. A caller that checks mWarning
            ' after the call returns can tell this early stop apart from a run that read rows.
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        ' The test above only compares with an empty string. Text made only of spaces passes it
        ' and is used here exactly as it stands, without trimming, as the department name handed
        ' to GetDepartmentID.
        Dim strDepartmentName As String = cboDepartments.Text
        ' The department lookup runs against conDest once per call, before the source query is set
        ' up. If it throws, the method leaves before the reader is opened, so no source row is
        ' read and nothing is handed to either store call.
        Dim intDepartmentID As Integer = GetDepartmentID(conDest, strDepartmentName)

        ' Rows with an empty FeeNum are left out, so every processed row has a fee number to pass
        ' to GetDocID. Ordering by FeeNum makes the status messages and log entries come out in
        ' fee number order.
        Dim strQuery As String = "SELECT * FROM none_INST_NAMES WHERE FeeNum <> '' ORDER BY FeeNum"
        ' strFeeNum, datDateFiled and intDocID are declared outside the loop, but each row assigns
        ' all three before any use, so no value from the previous row reaches the next document. A
        ' NULL FeeNum also fails the query's <> '' test, because a comparison with NULL is never
        ' true in SQL. Trim therefore never receives a null fee number here.
        Dim strFeeNum As String
        Dim datDateFiled As Date
        ' intDocID holds whatever GetDocID returned for the current row. It is copied into every
        ' Party and every Legal built for that row without any test, so the store calls receive
        ' that value unchanged, whatever it is.
        Dim intDocID As Integer

        ' The query has no parameters and no department filter, so the same set of source rows is
        ' read on every run, whichever department was chosen in the box. Changing the table name
        ' or the filter here changes which documents are converted.
        cmdSource.CommandText = strQuery
        daNames.SelectCommand = cmdSource
        daNames.Fill(dtNames)
        ' The loop reads rows forward only, through this reader.
        drNames = cmdSource.ExecuteReader


        ' Each source row is handled as one document on its own. All slot variables are declared
        ' inside the loop, so they start empty for every row and nothing carries over from the
        ' previous document. Two rows with the same FeeNum produce two separate batches, each with
        ' sort orders starting at 1.
        While drNames.Read
            ' DateFiled must hold a date. The value goes straight into a Date with no null check,
            ' and it is used with the fee number to find the document.
            datDateFiled = drNames("DateFiled")
            Dim lngFromId As Integer = 0
            Dim lngToId As Integer = 0
            Dim lngApIndex As Integer = 0

            ' There are fifteen grantor slots. A name fills the lowest empty slot in the order the
            ' columns are read, and the slot number later becomes its SortOrder. Once all fifteen
            ' are taken, further names of that kind are dropped with no log entry.
            Dim strGrantor1 As String = String.Empty
            ' Filled grantor slots always form an unbroken run starting at 1. Every placement
            ' takes the lowest empty slot, and a slot only becomes non-empty by being assigned.
            ' Example: three code 1 names in Name2, Name5 and Name9 fill slots 1, 2 and 3, never
            ' 1, 2 and 5. The SortOrder values stored for one document's grantors are therefore
            ' always consecutive.
            Dim strGrantor2 As String = String.Empty
            Dim strGrantor3 As String = String.Empty
            Dim strGrantor4 As String = String.Empty
            Dim strGrantor5 As String = String.Empty
            Dim strGrantor6 As String = String.Empty
            Dim strGrantor7 As String = String.Empty
            Dim strGrantor8 As String = String.Empty
            Dim strGrantor9 As String = String.Empty
            Dim strGrantor10 As String = String.Empty
            Dim strGrantor11 As String = String.Empty
            Dim strGrantor12 As String = String.Empty
            Dim strGrantor13 As String = String.Empty
            Dim strGrantor14 As String = String.Empty
            ' A row has fifteen name columns, and each column places at most one value into one
            ' slot. All fifteen grantor slots are therefore filled only when every column of the
            ' row carries a grantor name, and the fifteenth is filled by the last column read.
            Dim strGrantor15 As String = String.Empty

            ' Grantee slots follow the same rules: lowest empty slot first, slot number as
            ' SortOrder, and overflow past fifteen dropped.
            Dim strGrantee1 As String = String.Empty
            ' Grantor and grantee slots draw on the same fifteen columns. The number of grantors,
            ' grantees, continuations and legals in one row together can be at most fifteen.
            ' Example: a row with nine grantor columns has at most six columns left for grantees,
            ' continuations and legals combined.
            Dim strGrantee2 As String = String.Empty
            Dim strGrantee3 As String = String.Empty
            Dim strGrantee4 As String = String.Empty
            Dim strGrantee5 As String = String.Empty
            Dim strGrantee6 As String = String.Empty
            Dim strGrantee7 As String = String.Empty
            Dim strGrantee8 As String = String.Empty
            Dim strGrantee9 As String = String.Empty
            Dim strGrantee10 As String = String.Empty
            Dim strGrantee11 As String = String.Empty
            Dim strGrantee12 As String = String.Empty
            Dim strGrantee13 As String = String.Empty
            Dim strGrantee14 As String = String.Empty
            Dim strGrantee15 As String = String.Empty

            ' Continuation text has its own slots, filled in the same first-empty order. The nth
            ' continuation of a kind is appended to the nth name of that kind, no matter which
            ' columns they came from. Example: Name1 type 1 "SMITH JOHN", Name2 type 1 "DOE JANE"
            ' and Name3 type 3 " JR" give grantor 1 "SMITH JOHN JR" and grantor 2 "DOE JANE".
            Dim strGrantor1Cont As String = String.Empty
            ' A continuation has no link to the column next to it. Only the count of earlier
            ' continuations of the same kind decides its slot. Example: Name1 code 3 " JR" and
            ' Name2 code 1 "DOE JOHN" still give grantor 1 "DOE JOHN JR", because the continuation
            ' read first takes continuation slot 1 and the name read second takes grantor slot 1.
            Dim strGrantor2Cont As String = String.Empty
            Dim strGrantor3Cont As String = String.Empty
            Dim strGrantor4Cont As String = String.Empty
            Dim strGrantor5Cont As String = String.Empty
            Dim strGrantor6Cont As String = String.Empty
            Dim strGrantor7Cont As String = String.Empty
            Dim strGrantor8Cont As String = String.Empty
            Dim strGrantor9Cont As String = String.Empty
            Dim strGrantor10Cont As String = String.Empty
            Dim strGrantor11Cont As String = String.Empty
            Dim strGrantor12Cont As String = String.Empty
            Dim strGrantor13Cont As String = String.Empty
            Dim strGrantor14Cont As String = String.Empty
            Dim strGrantor15Cont As String = String.Empty

            ' Grantee continuations pair with grantees purely by count. Example: grantees in Name6
            ' and Name8 and code 4 text only in Name9 attach the Name9 text to the Name6 grantee
            ' in slot 1, not to the Name8 grantee it follows. The Name8 grantee is stored with no
            ' continuation.
            Dim strGrantee1Cont As String = String.Empty
            Dim strGrantee2Cont As String = String.Empty
            Dim strGrantee3Cont As String = String.Empty
            Dim strGrantee4Cont As String = String.Empty
            Dim strGrantee5Cont As String = String.Empty
            Dim strGrantee6Cont As String = String.Empty
            Dim strGrantee7Cont As String = String.Empty
            Dim strGrantee8Cont As String = String.Empty
            Dim strGrantee9Cont As String = String.Empty
            Dim strGrantee10Cont As String = String.Empty
            Dim strGrantee11Cont As String = String.Empty
            Dim strGrantee12Cont As String = String.Empty
            Dim strGrantee13Cont As String = String.Empty
            Dim strGrantee14Cont As String = String.Empty
            Dim strGrantee15Cont As String = String.Empty

            ' Legal slots, numbered 1 to 15 like the party slots. The slot number becomes
            ' LegalSort.
            Dim strLegal1 As String = String.Empty
            Dim strLegal2 As String = String.Empty
            Dim strLegal3 As String = String.Empty
            Dim strLegal4 As String = String.Empty
            Dim strLegal5 As String = String.Empty
            Dim strLegal6 As String = String.Empty
            Dim strLegal7 As String = String.Empty
            Dim strLegal8 As String = String.Empty
            Dim strLegal9 As String = String.Empty
            Dim strLegal10 As String = String.Empty
            Dim strLegal11 As String = String.Empty
            Dim strLegal12 As String = String.Empty
            Dim strLegal13 As String = String.Empty
            Dim strLegal14 As String = String.Empty
            Dim strLegal15 As String = String.Empty

            ' Legal continuation slots. They pair by position with the legal slots, the same way
            ' party continuations pair with names.
            Dim strLegal1Cont As String = String.Empty
            ' Example: Name11 code 5 "LOT 4", Name12 code 6 " BLK 2" and Name13 code 0 "X" give
            ' legal 1 Notes "LOT 4 BLK 2". The "X" text takes continuation slot 2, and because
            ' strLegal2 stays empty, it never reaches a Legal record.
            Dim strLegal2Cont As String = String.Empty
            Dim strLegal3Cont As String = String.Empty
            Dim strLegal4Cont As String = String.Empty
            Dim strLegal5Cont As String = String.Empty
            Dim strLegal6Cont As String = String.Empty
            Dim strLegal7Cont As String = String.Empty
            Dim strLegal8Cont As String = String.Empty
            Dim strLegal9Cont As String = String.Empty
            Dim strLegal10Cont As String = String.Empty
            Dim strLegal11Cont As String = String.Empty
            Dim strLegal12Cont As String = String.Empty
            Dim strLegal13Cont As String = String.Empty
            Dim strLegal14Cont As String = String.Empty
            Dim strLegal15Cont As String = String.Empty

            ' These four hold working values for one column at a time. Each is assigned again at
            ' the start of every column pass before it is read, so none of them needs a reset
            ' between columns or between rows.
            Dim strName As String
            Dim strPrefix As String
            Dim strRow As String
            ' strNameType is built for every column, column 10 included. The column 10 branch
            ' reads its type from the literal "NameType10" instead, which is the same text the
            ' build produces when introw is 10. Both branches therefore use the type column of the
            ' same number.
            Dim strNameType As String

            ' FeeNum is trimmed, so padding in the source column is not passed to GetDocID. The
            ' lookup runs once per row, with the trimmed fee number and the filing date.
            strFeeNum = Trim(drNames("FeeNum"))
            intDocID = GetDocID(conDest, strFeeNum, datDateFiled)

            ' Columns are visited from 1 to 15, and this order decides which slot each name lands
            ' in and so its final sort order.
            For introw As Integer = 1 To 15
                ' Example: introw 7 gives strName "Name7" and strNameType "NameType7". Introw 10
                ' first builds "Name10" and "NameType10", and then the branch below replaces the
                ' name with "Names0" before any field is read.
                strPrefix = "Name"
                ' ToString on the loop integer gives plain digits with no padding. The column
                ' names read are therefore Name1 to Name9 and Name11 to Name15, never Name01.
                ' Column 10 is the exception and is handled by its own branch.
                strRow = introw.ToString
                strName = strPrefix & strRow
                strNameType = strPrefix & "Type" & introw.ToString
                ' Column 10 reads its text from a field named Names0 but takes its type from
                ' NameType10. The other fourteen columns read NameN with NameTypeN. This branch
                ' repeats the type handling of the general branch below, so any change to the
                ' codes must be made in both places.
                If introw = 10 Then
                    ' Name10 is never looked up. The name built above is replaced before any read,
                    ' so the text for column 10 comes only from Names0, and a Name10 column in the
                    ' source, if present, has no effect on the result.
                    strName = "Names0"
                    ' A null name or a null type code is skipped, as in the other columns.
                    If Not IsDBNull(drNames(strName)) AndAlso Not IsDBNull(drNames("NameType10")) Then

                        ' Codes are compared as strings. A code that matches no case leaves the
                        ' name unplaced, with no log entry.
                        Select Case drNames("NameType10")
                            ' Code 1 walks the grantor slots from 1 to 15 and stops at the first
                            ' empty one. A new name never overwrites a name placed by an earlier
                            ' column, and the name's position among grantors is fixed the moment
                            ' it is placed.
                            Case "1"
                                ' IsNullOrEmpty is the test for a free slot. A name read as an
                                ' empty string therefore leaves its slot free, and the next
                                ' grantor takes that slot.
                                If String.IsNullOrEmpty(strGrantor1) Then
                                    ' drNames returns an Object, and assigning it to a String uses
                                    ' Visual Basic's implicit conversion. A non-text value is
                                    ' stored as its converted text.
                                    strGrantor1 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor2) Then
                                    ' Example: if columns 1 to 9 placed exactly one grantor,
                                    ' strGrantor1 is already filled. Names0 with code 1 then lands
                                    ' here in slot 2 and becomes the grantor with SortOrder 2,
                                    ' ahead of any grantors in columns 11 to 15.
                                    strGrantor2 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor3) Then
                                    strGrantor3 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor4) Then
                                    strGrantor4 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor5) Then
                                    strGrantor5 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor6) Then
                                    strGrantor6 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor7) Then
                                    strGrantor7 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor8) Then
                                    strGrantor8 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor9) Then
                                    strGrantor9 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor10) Then
                                    ' At column 10 only columns 1 to 9 have been read, so at most
                                    ' nine slots of any kind are already filled. Names0 lands in
                                    ' slot 10 at the latest. Here that happens only when all nine
                                    ' earlier columns carried grantor names of code 1 or 7.
                                    strGrantor10 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor11) Then
                                    strGrantor11 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor12) Then
                                    strGrantor12 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor13) Then
                                    strGrantor13 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor14) Then
                                    strGrantor14 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor15) Then
                                    strGrantor15 = drNames(strName)
                                End If

                            ' Code 2 fills the grantee slots.
                            Case "2"
                                ' Code 2 applies the same lowest-empty-slot rule to the grantee
                                ' slots. A grantee from Names0 takes the slot after every grantee
                                ' found in columns 1 to 9, and grantees in columns 11 to 15 are
                                ' numbered after it.
                                If String.IsNullOrEmpty(strGrantee1) Then
                                    strGrantee1 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee2) Then
                                    strGrantee2 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee3) Then
                                    strGrantee3 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee4) Then
                                    strGrantee4 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee5) Then
                                    strGrantee5 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee6) Then
                                    strGrantee6 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee7) Then
                                    strGrantee7 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee8) Then
                                    strGrantee8 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee9) Then
                                    strGrantee9 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee10) Then
                                    strGrantee10 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee11) Then
                                    strGrantee11 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee12) Then
                                    strGrantee12 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee13) Then
                                    strGrantee13 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee14) Then
                                    strGrantee14 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee15) Then
                                    strGrantee15 = drNames(strName)
                                End If

                            ' Codes 3 and 8 both feed the grantor continuation slots. Their
                            ' combined column order decides which grantor each piece is joined to.
                            Case "3"
                                ' A code 3 text from Names0 goes to the continuation slot numbered
                                ' one more than the count of grantor continuations already placed.
                                ' Example: if columns 1 to 9 held one code 8 text, Names0 code 3
                                ' takes slot 2 and is later appended to grantor 2, if that slot
                                ' holds a name.
                                If String.IsNullOrEmpty(strGrantor1Cont) Then
                                    strGrantor1Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor2Cont) Then
                                    strGrantor2Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor3Cont) Then
                                    strGrantor3Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor4Cont) Then
                                    strGrantor4Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor5Cont) Then
                                    strGrantor5Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor6Cont) Then
                                    strGrantor6Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor7Cont) Then
                                    strGrantor7Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor8Cont) Then
                                    strGrantor8Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor9Cont) Then
                                    strGrantor9Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor10Cont) Then
                                    strGrantor10Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor11Cont) Then
                                    strGrantor11Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor12Cont) Then
                                    strGrantor12Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor13Cont) Then
                                    strGrantor13Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor14Cont) Then
                                    strGrantor14Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor15Cont) Then
                                    strGrantor15Cont = drNames(strName)
                                End If

                            ' Code 4 is the only code that fills grantee continuation slots.
                            Case "4"
                                ' Example: when columns 1 to 9 hold no code 4 text, Names0 code 4
                                ' takes grantee continuation slot 1. It is later appended to the
                                ' first grantee in column order, even when that grantee comes from
                                ' a column after 10.
                                If String.IsNullOrEmpty(strGrantee1Cont) Then
                                    strGrantee1Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee2Cont) Then
                                    strGrantee2Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee3Cont) Then
                                    strGrantee3Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee4Cont) Then
                                    strGrantee4Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee5Cont) Then
                                    strGrantee5Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee6Cont) Then
                                    strGrantee6Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee7Cont) Then
                                    strGrantee7Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee8Cont) Then
                                    strGrantee8Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee9Cont) Then
                                    strGrantee9Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee10Cont) Then
                                    strGrantee10Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee11Cont) Then
                                    strGrantee11Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee12Cont) Then
                                    strGrantee12Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee13Cont) Then
                                    strGrantee13Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee14Cont) Then
                                    strGrantee14Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantee15Cont) Then
                                    strGrantee15Cont = drNames(strName)
                                End If

                            ' Codes 5 and 9 both fill the legal slots. Codes 6 and 0 both fill the
                            ' legal continuation slots.
                            Case "5"
                                ' Code 5 text from Names0 fills the next legal slot, and that slot
                                ' number becomes LegalSort. Example: a code 9 legal in Name3 and a
                                ' code 5 legal in Names0 give LegalSort 1 for the Name3 text and
                                ' LegalSort 2 for the Names0 text.
                                If String.IsNullOrEmpty(strLegal1) Then
                                    strLegal1 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal2) Then
                                    strLegal2 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal3) Then
                                    strLegal3 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal4) Then
                                    strLegal4 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal5) Then
                                    strLegal5 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal6) Then
                                    strLegal6 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal7) Then
                                    strLegal7 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal8) Then
                                    strLegal8 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal9) Then
                                    strLegal9 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal10) Then
                                    strLegal10 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal11) Then
                                    strLegal11 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal12) Then
                                    strLegal12 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal13) Then
                                    strLegal13 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal14) Then
                                    strLegal14 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal15) Then
                                    strLegal15 = drNames(strName)
                                End If

                            Case "6"
                                ' Legal continuations from Names0 pair by count as well. Example:
                                ' with one code 0 text in Name4, Names0 code 6 takes continuation
                                ' slot 2. It is appended to legal 2 if the row has a second legal,
                                ' and otherwise it is never stored.
                                If String.IsNullOrEmpty(strLegal1Cont) Then
                                    strLegal1Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal2Cont) Then
                                    strLegal2Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal3Cont) Then
                                    strLegal3Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal4Cont) Then
                                    strLegal4Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal5Cont) Then
                                    strLegal5Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal6Cont) Then
                                    strLegal6Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal7Cont) Then
                                    strLegal7Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal8Cont) Then
                                    strLegal8Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal9Cont) Then
                                    strLegal9Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal10Cont) Then
                                    strLegal10Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal11Cont) Then
                                    strLegal11Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal12Cont) Then
                                    strLegal12Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal13Cont) Then
                                    strLegal13Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal14Cont) Then
                                    strLegal14Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal15Cont) Then
                                    strLegal15Cont = drNames(strName)
                                End If

                            ' Code 7 places its text in the grantor name slots exactly as code 1
                            ' does, so codes 1 and 7 share one grantor numbering. Example: Name2
                            ' code 7 and Names0 code 1 give grantor 1 from Name2 and grantor 2
                            ' from Names0, and both are stored with PartyType 1.
                            Case "7"
                                If String.IsNullOrEmpty(strGrantor1) Then
                                    strGrantor1 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor2) Then
                                    strGrantor2 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor3) Then
                                    strGrantor3 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor4) Then
                                    strGrantor4 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor5) Then
                                    strGrantor5 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor6) Then
                                    strGrantor6 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor7) Then
                                    strGrantor7 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor8) Then
                                    strGrantor8 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor9) Then
                                    strGrantor9 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor10) Then
                                    strGrantor10 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor11) Then
                                    strGrantor11 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor12) Then
                                    strGrantor12 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor13) Then
                                    strGrantor13 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor14) Then
                                    strGrantor14 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor15) Then
                                    strGrantor15 = drNames(strName)
                                End If


                            ' Same target as code 3: the next free grantor continuation slot.
                            Case "8"
                                If String.IsNullOrEmpty(strGrantor1Cont) Then
                                    strGrantor1Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor2Cont) Then
                                    strGrantor2Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor3Cont) Then
                                    strGrantor3Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor4Cont) Then
                                    strGrantor4Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor5Cont) Then
                                    strGrantor5Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor6Cont) Then
                                    strGrantor6Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor7Cont) Then
                                    strGrantor7Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor8Cont) Then
                                    strGrantor8Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor9Cont) Then
                                    strGrantor9Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor10Cont) Then
                                    strGrantor10Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor11Cont) Then
                                    strGrantor11Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor12Cont) Then
                                    strGrantor12Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor13Cont) Then
                                    strGrantor13Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor14Cont) Then
                                    strGrantor14Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strGrantor15Cont) Then
                                    strGrantor15Cont = drNames(strName)
                                End If


                            ' Same target as code 5: the next free legal slot.
                            Case "9"
                                If String.IsNullOrEmpty(strLegal1) Then
                                    strLegal1 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal2) Then
                                    strLegal2 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal3) Then
                                    strLegal3 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal4) Then
                                    strLegal4 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal5) Then
                                    strLegal5 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal6) Then
                                    strLegal6 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal7) Then
                                    strLegal7 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal8) Then
                                    strLegal8 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal9) Then
                                    strLegal9 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal10) Then
                                    strLegal10 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal11) Then
                                    strLegal11 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal12) Then
                                    strLegal12 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal13) Then
                                    strLegal13 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal14) Then
                                    strLegal14 = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal15) Then
                                    strLegal15 = drNames(strName)
                                End If

                            ' Same target as code 6: the next free legal continuation slot.
                            Case "0"
                                If String.IsNullOrEmpty(strLegal1Cont) Then
                                    strLegal1Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal2Cont) Then
                                    strLegal2Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal3Cont) Then
                                    strLegal3Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal4Cont) Then
                                    strLegal4Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal5Cont) Then
                                    strLegal5Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal6Cont) Then
                                    strLegal6Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal7Cont) Then
                                    strLegal7Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal8Cont) Then
                                    strLegal8Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal9Cont) Then
                                    strLegal9Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal10Cont) Then
                                    strLegal10Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal11Cont) Then
                                    strLegal11Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal12Cont) Then
                                    strLegal12Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal13Cont) Then
                                    strLegal13Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal14Cont) Then
                                    strLegal14Cont = drNames(strName)
                                ElseIf String.IsNullOrEmpty(strLegal15Cont) Then
                                    strLegal15Cont = drNames(strName)
                                End If

                        End Select

                    End If

                Else


                    ' The name is checked for null before its type, so a type code in a column
                    ' with no name is ignored.
                    If Not IsDBNull(drNames(strName)) Then

                        ' A name with a null type code is dropped, because without a code there is
                        ' no slot to place it in.
                        If Not IsDBNull(drNames(strNameType)) Then
                            ' Each of the fifteen columns runs exactly one of the two branches and
                            ' at most one case. A column therefore places at most one value into
                            ' at most one slot per row, which is what keeps each slot group's fill
                            ' limited to the number of columns read so far.
                            Select Case drNames(strNameType)

                                ' The codes here are the same as in the column 10 branch above and
                                ' must stay in step with it.
                                Case "1"
                                    ' Example: on a fresh row, Name1 code 1 "SMITH JOHN" finds
                                    ' strGrantor1 empty and takes slot 1. Name2 code 1 "DOE JANE"
                                    ' then finds slot 1 filled and moves on to slot 2, so the two
                                    ' become grantors 1 and 2.
                                    If String.IsNullOrEmpty(strGrantor1) Then
                                        ' A name made only of spaces is not null or empty. It
                                        ' takes a slot like any other name, blocks later names
                                        ' from that slot, and is later stored as a party whose
                                        ' name is those spaces, with its continuation appended if
                                        ' one pairs with it.
                                        strGrantor1 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor2) Then
                                        strGrantor2 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor3) Then
                                        strGrantor3 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor4) Then
                                        strGrantor4 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor5) Then
                                        strGrantor5 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor6) Then
                                        strGrantor6 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor7) Then
                                        strGrantor7 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor8) Then
                                        strGrantor8 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor9) Then
                                        strGrantor9 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor10) Then
                                        strGrantor10 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor11) Then
                                        ' A name from column N can reach slot N at the most,
                                        ' because only N minus 1 columns were read before it. A
                                        ' grantor lands in slot 11 here only when columns 1 to 10,
                                        ' Names0 included, all carried grantor names.
                                        strGrantor11 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor12) Then
                                        strGrantor12 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor13) Then
                                        strGrantor13 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor14) Then
                                        strGrantor14 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor15) Then
                                        strGrantor15 = drNames(strName)
                                    End If

                                ' Grantee slots fill in column order across both branches.
                                ' Example: Name3 code 2, Names0 code 2 and Name12 code 2 give
                                ' grantees 1, 2 and 3 in that order, because column 10 is visited
                                ' between columns 9 and 11.
                                Case "2"
                                    If String.IsNullOrEmpty(strGrantee1) Then
                                        strGrantee1 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee2) Then
                                        strGrantee2 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee3) Then
                                        strGrantee3 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee4) Then
                                        strGrantee4 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee5) Then
                                        strGrantee5 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee6) Then
                                        strGrantee6 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee7) Then
                                        strGrantee7 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee8) Then
                                        strGrantee8 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee9) Then
                                        strGrantee9 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee10) Then
                                        strGrantee10 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee11) Then
                                        strGrantee11 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee12) Then
                                        strGrantee12 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee13) Then
                                        strGrantee13 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee14) Then
                                        strGrantee14 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee15) Then
                                        strGrantee15 = drNames(strName)
                                    End If

                                ' Codes 3 and 8 are counted together in column order. Example:
                                ' Name4 code 8 and Name6 code 3 fill continuation slots 1 and 2 in
                                ' that order. The code 8 text is then appended to grantor 1 and
                                ' the code 3 text to grantor 2.
                                Case "3"
                                    If String.IsNullOrEmpty(strGrantor1Cont) Then
                                        strGrantor1Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor2Cont) Then
                                        strGrantor2Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor3Cont) Then
                                        strGrantor3Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor4Cont) Then
                                        strGrantor4Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor5Cont) Then
                                        strGrantor5Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor6Cont) Then
                                        strGrantor6Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor7Cont) Then
                                        strGrantor7Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor8Cont) Then
                                        strGrantor8Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor9Cont) Then
                                        strGrantor9Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor10Cont) Then
                                        strGrantor10Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor11Cont) Then
                                        strGrantor11Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor12Cont) Then
                                        strGrantor12Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor13Cont) Then
                                        strGrantor13Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor14Cont) Then
                                        strGrantor14Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor15Cont) Then
                                        strGrantor15Cont = drNames(strName)
                                    End If

                                ' Example: a row with two grantees and three code 4 texts puts the
                                ' third text in continuation slot 3. Because strGrantee3 stays
                                ' empty, the block that would join it never runs, and that text is
                                ' not stored anywhere.
                                Case "4"
                                    If String.IsNullOrEmpty(strGrantee1Cont) Then
                                        strGrantee1Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee2Cont) Then
                                        strGrantee2Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee3Cont) Then
                                        strGrantee3Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee4Cont) Then
                                        strGrantee4Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee5Cont) Then
                                        strGrantee5Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee6Cont) Then
                                        strGrantee6Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee7Cont) Then
                                        strGrantee7Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee8Cont) Then
                                        strGrantee8Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee9Cont) Then
                                        strGrantee9Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee10Cont) Then
                                        strGrantee10Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee11Cont) Then
                                        strGrantee11Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee12Cont) Then
                                        strGrantee12Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee13Cont) Then
                                        strGrantee13Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee14Cont) Then
                                        strGrantee14Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantee15Cont) Then
                                        strGrantee15Cont = drNames(strName)
                                    End If

                                ' Example: Name2 code 5 and Name8 code 9 give two legals with
                                ' LegalSort 1 and 2. Whether a legal came from code 5 or code 9
                                ' does not change the stored record, only the slot it took in
                                ' column order.
                                Case "5"
                                    If String.IsNullOrEmpty(strLegal1) Then
                                        strLegal1 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal2) Then
                                        strLegal2 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal3) Then
                                        strLegal3 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal4) Then
                                        strLegal4 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal5) Then
                                        strLegal5 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal6) Then
                                        strLegal6 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal7) Then
                                        strLegal7 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal8) Then
                                        strLegal8 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal9) Then
                                        strLegal9 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal10) Then
                                        strLegal10 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal11) Then
                                        strLegal11 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal12) Then
                                        strLegal12 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal13) Then
                                        strLegal13 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal14) Then
                                        strLegal14 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal15) Then
                                        strLegal15 = drNames(strName)
                                    End If

                                ' A legal continuation takes the next free continuation slot,
                                ' whether it came from code 6 or code 0. It is later appended to
                                ' the legal in the slot with the same number, so its own column
                                ' position plays no part in the pairing.
                                Case "6"
                                    If String.IsNullOrEmpty(strLegal1Cont) Then
                                        strLegal1Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal2Cont) Then
                                        strLegal2Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal3Cont) Then
                                        strLegal3Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal4Cont) Then
                                        strLegal4Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal5Cont) Then
                                        strLegal5Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal6Cont) Then
                                        strLegal6Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal7Cont) Then
                                        strLegal7Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal8Cont) Then
                                        strLegal8Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal9Cont) Then
                                        strLegal9Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal10Cont) Then
                                        strLegal10Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal11Cont) Then
                                        strLegal11Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal12Cont) Then
                                        strLegal12Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal13Cont) Then
                                        strLegal13Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal14Cont) Then
                                        strLegal14Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal15Cont) Then
                                        strLegal15Cont = drNames(strName)
                                    End If

                                ' As in the column 10 branch, code 7 shares the grantor name slots
                                ' with code 1. A code 7 name becomes a PartyType 1 party and takes
                                ' its SortOrder from the slot it landed in, counted together with
                                ' the code 1 names.
                                Case "7"
                                    If String.IsNullOrEmpty(strGrantor1) Then
                                        strGrantor1 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor2) Then
                                        strGrantor2 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor3) Then
                                        strGrantor3 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor4) Then
                                        strGrantor4 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor5) Then
                                        strGrantor5 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor6) Then
                                        strGrantor6 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor7) Then
                                        strGrantor7 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor8) Then
                                        strGrantor8 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor9) Then
                                        strGrantor9 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor10) Then
                                        strGrantor10 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor11) Then
                                        strGrantor11 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor12) Then
                                        strGrantor12 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor13) Then
                                        strGrantor13 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor14) Then
                                        strGrantor14 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor15) Then
                                        strGrantor15 = drNames(strName)
                                    End If


                                ' Code 8 shares the grantor continuation slots with code 3, as in
                                ' the column 10 branch.
                                Case "8"
                                    If String.IsNullOrEmpty(strGrantor1Cont) Then
                                        strGrantor1Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor2Cont) Then
                                        strGrantor2Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor3Cont) Then
                                        strGrantor3Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor4Cont) Then
                                        strGrantor4Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor5Cont) Then
                                        strGrantor5Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor6Cont) Then
                                        strGrantor6Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor7Cont) Then
                                        strGrantor7Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor8Cont) Then
                                        strGrantor8Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor9Cont) Then
                                        strGrantor9Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor10Cont) Then
                                        strGrantor10Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor11Cont) Then
                                        strGrantor11Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor12Cont) Then
                                        strGrantor12Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor13Cont) Then
                                        strGrantor13Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor14Cont) Then
                                        strGrantor14Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strGrantor15Cont) Then
                                        strGrantor15Cont = drNames(strName)
                                    End If


                                ' Code 9 shares the legal slots with code 5.
                                Case "9"
                                    If String.IsNullOrEmpty(strLegal1) Then
                                        strLegal1 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal2) Then
                                        strLegal2 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal3) Then
                                        strLegal3 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal4) Then
                                        strLegal4 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal5) Then
                                        strLegal5 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal6) Then
                                        strLegal6 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal7) Then
                                        strLegal7 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal8) Then
                                        strLegal8 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal9) Then
                                        strLegal9 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal10) Then
                                        strLegal10 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal11) Then
                                        strLegal11 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal12) Then
                                        strLegal12 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal13) Then
                                        strLegal13 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal14) Then
                                        strLegal14 = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal15) Then
                                        strLegal15 = drNames(strName)
                                    End If

                                ' Code 0 shares the legal continuation slots with code 6.
                                Case "0"
                                    If String.IsNullOrEmpty(strLegal1Cont) Then
                                        strLegal1Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal2Cont) Then
                                        strLegal2Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal3Cont) Then
                                        strLegal3Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal4Cont) Then
                                        strLegal4Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal5Cont) Then
                                        strLegal5Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal6Cont) Then
                                        strLegal6Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal7Cont) Then
                                        strLegal7Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal8Cont) Then
                                        strLegal8Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal9Cont) Then
                                        strLegal9Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal10Cont) Then
                                        strLegal10Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal11Cont) Then
                                        strLegal11Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal12Cont) Then
                                        strLegal12Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal13Cont) Then
                                        strLegal13Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal14Cont) Then
                                        strLegal14Cont = drNames(strName)
                                    ElseIf String.IsNullOrEmpty(strLegal15Cont) Then
                                        strLegal15Cont = drNames(strName)
                                    End If
                            End Select

                        End If

                    End If

                End If
            Next

            ' Reported once per source row, after all fifteen columns have been sorted and before
            ' anything is stored.
            UpdateStatus("Converting parties and legals for doc " & strFeeNum, False)
            'Now you've got all the names for this doc in variables so lets convert them
            'into party table records.

            Dim lstParty As New List(Of ConversionStorage.Domain.Party)
            ' New lists for each row, so each store call gets only this document's records.
            Dim lstLegals As New List(Of ConversionStorage.Domain.Legal)

            ' A party is created only when its name slot is filled. A continuation whose matching
            ' name slot is empty is never stored.
            If Not String.IsNullOrEmpty(strGrantor1) Then
                ' The continuation is appended with no separator, so any space between the two
                ' parts must come from the source text. Example: "SMITH JOHN" with " JR" gives
                ' "SMITH JOHN JR", but with "JR" it gives "SMITH JOHNJR".
                strGrantor1 = strGrantor1 & strGrantor1Cont
                ' The 70 character limit is applied after joining, so the continuation counts
                ' toward it. The log line holds the full text before the cut. Example: a 50
                ' character name with a 30 character continuation is 80 long; the log shows all
                ' 80, and the first 70 are kept.
                If strGrantor1.Length > 70 Then
                    ' The log line begins with the trimmed fee number and then holds the joined
                    ' text before it is cut. Example: fee number "A100" gives a line that starts
                    ' "A100> truncating grantor name ", followed by every character of the joined
                    ' name.
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor1)
                    ' Substring(0, 70) keeps the characters at indexes 0 to 69, so exactly 70
                    ' remain. A joined name of exactly 70 characters skips this block and is
                    ' stored whole, with no log line.
                    strGrantor1 = strGrantor1.Substring(0, 70)
                End If
                ' PartyType 1 is used for grantors. SortOrder is the slot number, so grantors are
                ' numbered from 1 in the order their columns were read.
                Dim partygrantor1 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor1, .PartyType = 1, .SortOrder = 1, .DocumentID = intDocID}
                ' Parties are added to this row's list in slot order. Grantors appear in the list
                ' as 1, 2, 3 and so on, and all of them come ahead of any grantee added further
                ' down.
                lstParty.Add(partygrantor1)
            End If

            ' Slot 2 is filled only when slot 1 is, because names always take the lowest empty
            ' slot. This block therefore runs only after the slot 1 block has already added a
            ' grantor party to the list.
            If Not String.IsNullOrEmpty(strGrantor2) Then
                ' strGrantor2Cont is the second grantor continuation in column order, whichever of
                ' codes 3 and 8 placed it. It joins the second grantor even when it was read from
                ' a column before that grantor's own column.
                strGrantor2 = strGrantor2 & strGrantor2Cont
                If strGrantor2.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor2)
                    strGrantor2 = strGrantor2.Substring(0, 70)
                End If
                ' SortOrder 2 follows from the slot, not from the column. A grantor read from
                ' Name9 still gets SortOrder 2 when it is the second grantor found in the row.
                Dim partygrantor2 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor2, .PartyType = 1, .SortOrder = 2, .DocumentID = intDocID}
                lstParty.Add(partygrantor2)
            End If

            If Not String.IsNullOrEmpty(strGrantor3) Then
                strGrantor3 = strGrantor3 & strGrantor3Cont
                If strGrantor3.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor3)
                    strGrantor3 = strGrantor3.Substring(0, 70)
                End If
                Dim partygrantor3 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor3, .PartyType = 1, .SortOrder = 3, .DocumentID = intDocID}
                lstParty.Add(partygrantor3)
            End If

            If Not String.IsNullOrEmpty(strGrantor4) Then
                strGrantor4 = strGrantor4 & strGrantor4Cont
                ' Each slot runs its own length test after joining, so a long continuation can
                ' push a short name over the limit. Example: a 65 character grantor 4 with a 10
                ' character continuation is 75 long. It is logged in full and stored as its first
                ' 70 characters.
                If strGrantor4.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor4)
                    strGrantor4 = strGrantor4.Substring(0, 70)
                End If
                Dim partygrantor4 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor4, .PartyType = 1, .SortOrder = 4, .DocumentID = intDocID}
                lstParty.Add(partygrantor4)
            End If

            If Not String.IsNullOrEmpty(strGrantor5) Then
                strGrantor5 = strGrantor5 & strGrantor5Cont
                If strGrantor5.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor5)
                    strGrantor5 = strGrantor5.Substring(0, 70)
                End If
                Dim partygrantor5 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor5, .PartyType = 1, .SortOrder = 5, .DocumentID = intDocID}
                lstParty.Add(partygrantor5)
            End If

            If Not String.IsNullOrEmpty(strGrantor6) Then
                strGrantor6 = strGrantor6 & strGrantor6Cont
                If strGrantor6.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor6)
                    strGrantor6 = strGrantor6.Substring(0, 70)
                End If
                Dim partygrantor6 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor6, .PartyType = 1, .SortOrder = 6, .DocumentID = intDocID}
                lstParty.Add(partygrantor6)
            End If

            If Not String.IsNullOrEmpty(strGrantor7) Then
                strGrantor7 = strGrantor7 & strGrantor7Cont
                If strGrantor7.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor7)
                    strGrantor7 = strGrantor7.Substring(0, 70)
                End If
                ' Example: a row whose columns 1 to 7 all carry code 1 or code 7 names fills
                ' grantor slots 1 to 7. This block builds SortOrder 7 from the seventh of them,
                ' the Name7 text.
                Dim partygrantor7 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor7, .PartyType = 1, .SortOrder = 7, .DocumentID = intDocID}
                lstParty.Add(partygrantor7)
            End If

            If Not String.IsNullOrEmpty(strGrantor8) Then
                strGrantor8 = strGrantor8 & strGrantor8Cont
                If strGrantor8.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor8)
                    strGrantor8 = strGrantor8.Substring(0, 70)
                End If
                Dim partygrantor8 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor8, .PartyType = 1, .SortOrder = 8, .DocumentID = intDocID}
                lstParty.Add(partygrantor8)
            End If

            If Not String.IsNullOrEmpty(strGrantor9) Then
                strGrantor9 = strGrantor9 & strGrantor9Cont
                If strGrantor9.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor9)
                    strGrantor9 = strGrantor9.Substring(0, 70)
                End If
                Dim partygrantor9 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor9, .PartyType = 1, .SortOrder = 9, .DocumentID = intDocID}
                lstParty.Add(partygrantor9)
            End If

            If Not String.IsNullOrEmpty(strGrantor10) Then
                strGrantor10 = strGrantor10 & strGrantor10Cont
                If strGrantor10.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor10)
                    strGrantor10 = strGrantor10.Substring(0, 70)
                End If
                ' Slot 10 can hold Names0 text when columns 1 to 9 all placed grantors. That party
                ' still gets SortOrder 10, the same as any tenth grantor, and nothing in the
                ' stored record shows which column it came from.
                Dim partygrantor10 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor10, .PartyType = 1, .SortOrder = 10, .DocumentID = intDocID}
                lstParty.Add(partygrantor10)
            End If

            If Not String.IsNullOrEmpty(strGrantor11) Then
                strGrantor11 = strGrantor11 & strGrantor11Cont
                If strGrantor11.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor11)
                    strGrantor11 = strGrantor11.Substring(0, 70)
                End If
                Dim partygrantor11 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor11, .PartyType = 1, .SortOrder = 11, .DocumentID = intDocID}
                lstParty.Add(partygrantor11)
            End If

            If Not String.IsNullOrEmpty(strGrantor12) Then
                strGrantor12 = strGrantor12 & strGrantor12Cont
                If strGrantor12.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor12)
                    strGrantor12 = strGrantor12.Substring(0, 70)
                End If
                Dim partygrantor12 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor12, .PartyType = 1, .SortOrder = 12, .DocumentID = intDocID}
                lstParty.Add(partygrantor12)
            End If

            If Not String.IsNullOrEmpty(strGrantor13) Then
                strGrantor13 = strGrantor13 & strGrantor13Cont
                If strGrantor13.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor13)
                    strGrantor13 = strGrantor13.Substring(0, 70)
                End If
                Dim partygrantor13 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor13, .PartyType = 1, .SortOrder = 13, .DocumentID = intDocID}
                lstParty.Add(partygrantor13)
            End If

            If Not String.IsNullOrEmpty(strGrantor14) Then
                strGrantor14 = strGrantor14 & strGrantor14Cont
                If strGrantor14.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor14)
                    strGrantor14 = strGrantor14.Substring(0, 70)
                End If
                Dim partygrantor14 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor14, .PartyType = 1, .SortOrder = 14, .DocumentID = intDocID}
                lstParty.Add(partygrantor14)
            End If

            If Not String.IsNullOrEmpty(strGrantor15) Then
                strGrantor15 = strGrantor15 & strGrantor15Cont
                If strGrantor15.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantor name " & strGrantor15)
                    strGrantor15 = strGrantor15.Substring(0, 70)
                End If
                ' SortOrder 15 can only come from a row in which all fifteen columns carry grantor
                ' names, since each column fills at most one slot. Such a row has no grantees, no
                ' continuations and no legals, so its legal list stays empty.
                Dim partygrantor15 As New ConversionStorage.Domain.Party With {.PartyName = strGrantor15, .PartyType = 1, .SortOrder = 15, .DocumentID = intDocID}
                lstParty.Add(partygrantor15)
            End If

            ' Grantees follow the same rules: join with the continuation, cut at 70 characters,
            ' and log the full text. They have their own SortOrder sequence starting at 1.
            If Not String.IsNullOrEmpty(strGrantee1) Then
                ' strGrantee1Cont holds the first code 4 text of the row. It is joined here to the
                ' first grantee, whichever columns the two came from.
                strGrantee1 = strGrantee1 & strGrantee1Cont
                If strGrantee1.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee1)
                    ' Example: a 72 character grantee 1 is logged as the fee number, then ">
                    ' truncating grantee name ", then all 72 characters. It is stored as its first
                    ' 70 characters.
                    strGrantee1 = strGrantee1.Substring(0, 70)
                End If
                ' PartyType 2 is used for grantees. A grantor and a grantee can both have
                ' SortOrder 1 in the same document, because the two kinds are numbered separately.
                Dim partygrantee1 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee1, .PartyType = 2, .SortOrder = 1, .DocumentID = intDocID}
                ' Grantee blocks run only after every grantor block has finished. In the list
                ' handed to StoreParties, every PartyType 1 entry comes before every PartyType 2
                ' entry.
                lstParty.Add(partygrantee1)
            End If

            If Not String.IsNullOrEmpty(strGrantee2) Then
                strGrantee2 = strGrantee2 & strGrantee2Cont
                If strGrantee2.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee2)
                    strGrantee2 = strGrantee2.Substring(0, 70)
                End If
                ' SortOrder 2 here marks the second grantee. A grantor with SortOrder 2 in the
                ' same list is a separate party, told apart only by its PartyType.
                Dim partygrantee2 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee2, .PartyType = 2, .SortOrder = 2, .DocumentID = intDocID}
                lstParty.Add(partygrantee2)
            End If

            If Not String.IsNullOrEmpty(strGrantee3) Then
                strGrantee3 = strGrantee3 & strGrantee3Cont
                If strGrantee3.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee3)
                    strGrantee3 = strGrantee3.Substring(0, 70)
                End If
                Dim partygrantee3 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee3, .PartyType = 2, .SortOrder = 3, .DocumentID = intDocID}
                lstParty.Add(partygrantee3)
            End If

            If Not String.IsNullOrEmpty(strGrantee4) Then
                strGrantee4 = strGrantee4 & strGrantee4Cont
                If strGrantee4.Length > 70 Then
                    ' The grantee limit is the same 70 characters as for grantors and is tested
                    ' after joining. Example: a 40 character grantee 4 with a 35 character
                    ' continuation is 75 long, so it is logged and cut to 70.
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee4)
                    strGrantee4 = strGrantee4.Substring(0, 70)
                End If
                Dim partygrantee4 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee4, .PartyType = 2, .SortOrder = 4, .DocumentID = intDocID}
                lstParty.Add(partygrantee4)
            End If

            If Not String.IsNullOrEmpty(strGrantee5) Then
                strGrantee5 = strGrantee5 & strGrantee5Cont
                If strGrantee5.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee5)
                    strGrantee5 = strGrantee5.Substring(0, 70)
                End If
                Dim partygrantee5 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee5, .PartyType = 2, .SortOrder = 5, .DocumentID = intDocID}
                lstParty.Add(partygrantee5)
            End If

            If Not String.IsNullOrEmpty(strGrantee6) Then
                strGrantee6 = strGrantee6 & strGrantee6Cont
                If strGrantee6.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee6)
                    strGrantee6 = strGrantee6.Substring(0, 70)
                End If
                Dim partygrantee6 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee6, .PartyType = 2, .SortOrder = 6, .DocumentID = intDocID}
                lstParty.Add(partygrantee6)
            End If

            If Not String.IsNullOrEmpty(strGrantee7) Then
                strGrantee7 = strGrantee7 & strGrantee7Cont
                If strGrantee7.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee7)
                    strGrantee7 = strGrantee7.Substring(0, 70)
                End If
                Dim partygrantee7 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee7, .PartyType = 2, .SortOrder = 7, .DocumentID = intDocID}
                lstParty.Add(partygrantee7)
            End If

            If Not String.IsNullOrEmpty(strGrantee8) Then
                strGrantee8 = strGrantee8 & strGrantee8Cont
                If strGrantee8.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee8)
                    strGrantee8 = strGrantee8.Substring(0, 70)
                End If
                Dim partygrantee8 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee8, .PartyType = 2, .SortOrder = 8, .DocumentID = intDocID}
                lstParty.Add(partygrantee8)
            End If

            If Not String.IsNullOrEmpty(strGrantee9) Then
                strGrantee9 = strGrantee9 & strGrantee9Cont
                If strGrantee9.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee9)
                    strGrantee9 = strGrantee9.Substring(0, 70)
                End If
                Dim partygrantee9 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee9, .PartyType = 2, .SortOrder = 9, .DocumentID = intDocID}
                lstParty.Add(partygrantee9)
            End If

            If Not String.IsNullOrEmpty(strGrantee10) Then
                strGrantee10 = strGrantee10 & strGrantee10Cont
                If strGrantee10.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee10)
                    strGrantee10 = strGrantee10.Substring(0, 70)
                End If
                Dim partygrantee10 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee10, .PartyType = 2, .SortOrder = 10, .DocumentID = intDocID}
                ' A grantee reaches slot 10 only when nine grantees came before it in column
                ' order. That leaves at most five columns in the row for grantors, continuations
                ' and legals.
                lstParty.Add(partygrantee10)
            End If

            If Not String.IsNullOrEmpty(strGrantee11) Then
                strGrantee11 = strGrantee11 & strGrantee11Cont
                If strGrantee11.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee11)
                    strGrantee11 = strGrantee11.Substring(0, 70)
                End If
                Dim partygrantee11 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee11, .PartyType = 2, .SortOrder = 11, .DocumentID = intDocID}
                lstParty.Add(partygrantee11)
            End If

            If Not String.IsNullOrEmpty(strGrantee12) Then
                strGrantee12 = strGrantee12 & strGrantee12Cont
                If strGrantee12.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee12)
                    strGrantee12 = strGrantee12.Substring(0, 70)
                End If
                Dim partygrantee12 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee12, .PartyType = 2, .SortOrder = 12, .DocumentID = intDocID}
                lstParty.Add(partygrantee12)
            End If

            If Not String.IsNullOrEmpty(strGrantee13) Then
                strGrantee13 = strGrantee13 & strGrantee13Cont
                If strGrantee13.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee13)
                    strGrantee13 = strGrantee13.Substring(0, 70)
                End If
                Dim partygrantee13 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee13, .PartyType = 2, .SortOrder = 13, .DocumentID = intDocID}
                lstParty.Add(partygrantee13)
            End If

            If Not String.IsNullOrEmpty(strGrantee14) Then
                strGrantee14 = strGrantee14 & strGrantee14Cont
                If strGrantee14.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee14)
                    strGrantee14 = strGrantee14.Substring(0, 70)
                End If
                Dim partygrantee14 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee14, .PartyType = 2, .SortOrder = 14, .DocumentID = intDocID}
                lstParty.Add(partygrantee14)
            End If

            If Not String.IsNullOrEmpty(strGrantee15) Then
                strGrantee15 = strGrantee15 & strGrantee15Cont
                If strGrantee15.Length > 70 Then
                    WriteLogEntry(strFeeNum & "> truncating grantee name " & strGrantee15)
                    strGrantee15 = strGrantee15.Substring(0, 70)
                End If
                Dim partygrantee15 As New ConversionStorage.Domain.Party With {.PartyName = strGrantee15, .PartyType = 2, .SortOrder = 15, .DocumentID = intDocID}
                ' As with grantors, SortOrder 15 for a grantee means all fifteen columns carried
                ' grantee names. Such a row stores no grantors and no legals.
                lstParty.Add(partygrantee15)
            End If

            ' Grantors and grantees go to the store together in one list, with grantors first.
            ' This call runs for every row, so the list is empty when a row had no party names.
            ConversionStorage.DataController.Parties.StoreParties(lstParty)


            '---------------------------
            '   now for the legals
            '---------------------------
            If Not String.IsNullOrEmpty(strLegal1) Then
                ' Legal text is joined with its continuation but is not cut or logged. It reaches
                ' the store at whatever length the source gave.
                strLegal1 = strLegal1 & strLegal1Cont
                ' A new Legal object is created for each filled slot, and each of the fields set
                ' below is assigned explicitly. Every Legal record from this method has the same
                ' shape apart from DocID, Notes and LegalSort.
                Dim legal1 As New ConversionStorage.Domain.Legal
                ' DocID comes from the same GetDocID result used for the parties of this row. A
                ' row's parties and legals therefore carry one document id.
                legal1.DocID = intDocID
                ' The whole legal text goes into Notes. Every structured field below is set to
                ' empty or 0, because the row gives only one piece of free text per legal.
                legal1.Notes = strLegal1
                ' LegalSort is the slot number, 1 to 15, in the order the columns were read.
                legal1.LegalSort = 1
                ' The Legal field gets an empty string, and the text is carried only in Notes.
                ' Example: "LOT 4" joined with " BLK 2" gives Notes "LOT 4 BLK 2", while Legal,
                ' Block and Lot stay empty.
                legal1.Legal = String.Empty
                legal1.Block = String.Empty
                legal1.Lot = String.Empty
                ' CityID, SubdivisionID, LegalCompare, Page and AbstractNumber all get 0, and the
                ' text fields get String.Empty. None of the fields set here is left as Nothing.
                legal1.CityID = 0
                legal1.SubdivisionID = 0
                legal1.LegalCompare = 0
                legal1.Page = 0
                legal1.SurveyName = String.Empty
                legal1.AbstractNumber = 0
                legal1.Twp = String.Empty
                legal1.Rge = String.Empty
                legal1.Sec = String.Empty
                legal1.Custom1 = String.Empty
                legal1.Custom2 = String.Empty
                legal1.Custom3 = String.Empty
                ' Legals are added in slot order. The LegalSort values in the list run 1, 2, 3
                ' with no gaps, because legal slots fill from the lowest empty one just like party
                ' slots.
                lstLegals.Add(legal1)
            End If

            If Not String.IsNullOrEmpty(strLegal2) Then
                ' strLegal2Cont is the second legal continuation in column order, across codes 6
                ' and 0. It is joined with no separator and no length limit, unlike party names.
                strLegal2 = strLegal2 & strLegal2Cont
                Dim legal2 As New ConversionStorage.Domain.Legal
                legal2.DocID = intDocID
                legal2.Notes = strLegal2
                ' LegalSort 2 is the second legal in column order across codes 5 and 9, not the
                ' second code 5 legal. Example: Name1 code 9 and Name3 code 5 give this slot the
                ' Name3 text.
                legal2.LegalSort = 2
                legal2.Legal = String.Empty
                legal2.Block = String.Empty
                legal2.Lot = String.Empty
                legal2.CityID = 0
                legal2.SubdivisionID = 0
                legal2.LegalCompare = 0
                legal2.Page = 0
                legal2.SurveyName = String.Empty
                legal2.AbstractNumber = 0
                legal2.Twp = String.Empty
                legal2.Rge = String.Empty
                legal2.Sec = String.Empty
                legal2.Custom1 = String.Empty
                legal2.Custom2 = String.Empty
                legal2.Custom3 = String.Empty
                lstLegals.Add(legal2)
            End If

            If Not String.IsNullOrEmpty(strLegal3) Then
                strLegal3 = strLegal3 & strLegal3Cont
                Dim legal3 As New ConversionStorage.Domain.Legal
                legal3.DocID = intDocID
                legal3.Notes = strLegal3
                legal3.LegalSort = 3
                legal3.Legal = String.Empty
                legal3.Block = String.Empty
                legal3.Lot = String.Empty
                legal3.CityID = 0
                legal3.SubdivisionID = 0
                legal3.LegalCompare = 0
                legal3.Page = 0
                legal3.SurveyName = String.Empty
                legal3.AbstractNumber = 0
                legal3.Twp = String.Empty
                legal3.Rge = String.Empty
                legal3.Sec = String.Empty
                legal3.Custom1 = String.Empty
                legal3.Custom2 = String.Empty
                legal3.Custom3 = String.Empty
                lstLegals.Add(legal3)
            End If

            If Not String.IsNullOrEmpty(strLegal4) Then
                strLegal4 = strLegal4 & strLegal4Cont
                Dim legal4 As New ConversionStorage.Domain.Legal
                legal4.DocID = intDocID
                legal4.Notes = strLegal4
                legal4.LegalSort = 4
                legal4.Legal = String.Empty
                legal4.Block = String.Empty
                legal4.Lot = String.Empty
                legal4.CityID = 0
                legal4.SubdivisionID = 0
                legal4.LegalCompare = 0
                legal4.Page = 0
                legal4.SurveyName = String.Empty
                legal4.AbstractNumber = 0
                legal4.Twp = String.Empty
                legal4.Rge = String.Empty
                legal4.Sec = String.Empty
                legal4.Custom1 = String.Empty
                legal4.Custom2 = String.Empty
                legal4.Custom3 = String.Empty
                lstLegals.Add(legal4)
            End If

            If Not String.IsNullOrEmpty(strLegal5) Then
                strLegal5 = strLegal5 & strLegal5Cont
                Dim legal5 As New ConversionStorage.Domain.Legal
                legal5.DocID = intDocID
                legal5.Notes = strLegal5
                ' Example: a row with legals in Name2, Name6, Names0, Name11 and Name14 gives
                ' LegalSort 1 to 5 in that column order. This block therefore takes the Name14
                ' text.
                legal5.LegalSort = 5
                legal5.Legal = String.Empty
                legal5.Block = String.Empty
                legal5.Lot = String.Empty
                legal5.CityID = 0
                legal5.SubdivisionID = 0
                legal5.LegalCompare = 0
                legal5.Page = 0
                legal5.SurveyName = String.Empty
                legal5.AbstractNumber = 0
                legal5.Twp = String.Empty
                legal5.Rge = String.Empty
                legal5.Sec = String.Empty
                legal5.Custom1 = String.Empty
                legal5.Custom2 = String.Empty
                legal5.Custom3 = String.Empty
                lstLegals.Add(legal5)
            End If

            If Not String.IsNullOrEmpty(strLegal6) Then
                strLegal6 = strLegal6 & strLegal6Cont
                Dim legal6 As New ConversionStorage.Domain.Legal
                legal6.DocID = intDocID
                legal6.Notes = strLegal6
                legal6.LegalSort = 6
                legal6.Legal = String.Empty
                legal6.Block = String.Empty
                legal6.Lot = String.Empty
                legal6.CityID = 0
                legal6.SubdivisionID = 0
                legal6.LegalCompare = 0
                legal6.Page = 0
                legal6.SurveyName = String.Empty
                legal6.AbstractNumber = 0
                legal6.Twp = String.Empty
                legal6.Rge = String.Empty
                legal6.Sec = String.Empty
                legal6.Custom1 = String.Empty
                legal6.Custom2 = String.Empty
                legal6.Custom3 = String.Empty
                lstLegals.Add(legal6)
            End If

            If Not String.IsNullOrEmpty(strLegal7) Then
                strLegal7 = strLegal7 & strLegal7Cont
                Dim legal7 As New ConversionStorage.Domain.Legal
                legal7.DocID = intDocID
                legal7.Notes = strLegal7
                legal7.LegalSort = 7
                legal7.Legal = String.Empty
                legal7.Block = String.Empty
                legal7.Lot = String.Empty
                legal7.CityID = 0
                legal7.SubdivisionID = 0
                legal7.LegalCompare = 0
                legal7.Page = 0
                legal7.SurveyName = String.Empty
                legal7.AbstractNumber = 0
                legal7.Twp = String.Empty
                legal7.Rge = String.Empty
                legal7.Sec = String.Empty
                legal7.Custom1 = String.Empty
                legal7.Custom2 = String.Empty
                legal7.Custom3 = String.Empty
                lstLegals.Add(legal7)
            End If

            If Not String.IsNullOrEmpty(strLegal8) Then
                strLegal8 = strLegal8 & strLegal8Cont
                Dim legal8 As New ConversionStorage.Domain.Legal
                legal8.DocID = intDocID
                legal8.Notes = strLegal8
                legal8.LegalSort = 8
                legal8.Legal = String.Empty
                legal8.Block = String.Empty
                legal8.Lot = String.Empty
                legal8.CityID = 0
                legal8.SubdivisionID = 0
                legal8.LegalCompare = 0
                legal8.Page = 0
                legal8.SurveyName = String.Empty
                legal8.AbstractNumber = 0
                legal8.Twp = String.Empty
                legal8.Rge = String.Empty
                legal8.Sec = String.Empty
                legal8.Custom1 = String.Empty
                legal8.Custom2 = String.Empty
                legal8.Custom3 = String.Empty
                lstLegals.Add(legal8)
            End If

            If Not String.IsNullOrEmpty(strLegal9) Then
                strLegal9 = strLegal9 & strLegal9Cont
                Dim legal9 As New ConversionStorage.Domain.Legal
                legal9.DocID = intDocID
                legal9.Notes = strLegal9
                legal9.LegalSort = 9
                legal9.Legal = String.Empty
                legal9.Block = String.Empty
                legal9.Lot = String.Empty
                legal9.CityID = 0
                legal9.SubdivisionID = 0
                legal9.LegalCompare = 0
                legal9.Page = 0
                legal9.SurveyName = String.Empty
                legal9.AbstractNumber = 0
                legal9.Twp = String.Empty
                legal9.Rge = String.Empty
                legal9.Sec = String.Empty
                legal9.Custom1 = String.Empty
                legal9.Custom2 = String.Empty
                legal9.Custom3 = String.Empty
                lstLegals.Add(legal9)
            End If

            If Not String.IsNullOrEmpty(strLegal10) Then
                strLegal10 = strLegal10 & strLegal10Cont
                Dim legal10 As New ConversionStorage.Domain.Legal
                legal10.DocID = intDocID
                legal10.Notes = strLegal10
                ' A tenth legal needs ten legal columns in the row. That leaves at most five
                ' columns for party names and continuations, so such a row has at most five
                ' parties.
                legal10.LegalSort = 10
                legal10.Legal = String.Empty
                legal10.Block = String.Empty
                legal10.Lot = String.Empty
                legal10.CityID = 0
                legal10.SubdivisionID = 0
                legal10.LegalCompare = 0
                legal10.Page = 0
                legal10.SurveyName = String.Empty
                legal10.AbstractNumber = 0
                legal10.Twp = String.Empty
                legal10.Rge = String.Empty
                legal10.Sec = String.Empty
                legal10.Custom1 = String.Empty
                legal10.Custom2 = String.Empty
                legal10.Custom3 = String.Empty
                lstLegals.Add(legal10)
            End If

            If Not String.IsNullOrEmpty(strLegal11) Then
                strLegal11 = strLegal11 & strLegal11Cont
                Dim legal11 As New ConversionStorage.Domain.Legal
                legal11.DocID = intDocID
                legal11.Notes = strLegal11
                legal11.LegalSort = 11
                legal11.Legal = String.Empty
                legal11.Block = String.Empty
                legal11.Lot = String.Empty
                legal11.CityID = 0
                legal11.SubdivisionID = 0
                legal11.LegalCompare = 0
                legal11.Page = 0
                legal11.SurveyName = String.Empty
                legal11.AbstractNumber = 0
                legal11.Twp = String.Empty
                legal11.Rge = String.Empty
                legal11.Sec = String.Empty
                legal11.Custom1 = String.Empty
                legal11.Custom2 = String.Empty
                legal11.Custom3 = String.Empty
                lstLegals.Add(legal11)
            End If

            If Not String.IsNullOrEmpty(strLegal12) Then
                strLegal12 = strLegal12 & strLegal12Cont
                Dim legal12 As New ConversionStorage.Domain.Legal
                legal12.DocID = intDocID
                legal12.Notes = strLegal12
                legal12.LegalSort = 12
                legal12.Legal = String.Empty
                legal12.Block = String.Empty
                legal12.Lot = String.Empty
                legal12.CityID = 0
                legal12.SubdivisionID = 0
                legal12.LegalCompare = 0
                legal12.Page = 0
                legal12.SurveyName = String.Empty
                legal12.AbstractNumber = 0
                legal12.Twp = String.Empty
                legal12.Rge = String.Empty
                legal12.Sec = String.Empty
                legal12.Custom1 = String.Empty
                legal12.Custom2 = String.Empty
                legal12.Custom3 = String.Empty
                lstLegals.Add(legal12)
            End If


            If Not String.IsNullOrEmpty(strLegal13) Then
                strLegal13 = strLegal13 & strLegal13Cont
                Dim legal13 As New ConversionStorage.Domain.Legal
                legal13.DocID = intDocID
                legal13.Notes = strLegal13
                legal13.LegalSort = 13
                legal13.Legal = String.Empty
                legal13.Block = String.Empty
                legal13.Lot = String.Empty
                legal13.CityID = 0
                legal13.SubdivisionID = 0
                legal13.LegalCompare = 0
                legal13.Page = 0
                legal13.SurveyName = String.Empty
                legal13.AbstractNumber = 0
                legal13.Twp = String.Empty
                legal13.Rge = String.Empty
                legal13.Sec = String.Empty
                legal13.Custom1 = String.Empty
                legal13.Custom2 = String.Empty
                legal13.Custom3 = String.Empty
                lstLegals.Add(legal13)
            End If


            If Not String.IsNullOrEmpty(strLegal14) Then
                strLegal14 = strLegal14 & strLegal14Cont
                Dim legal14 As New ConversionStorage.Domain.Legal
                legal14.DocID = intDocID
                legal14.Notes = strLegal14
                legal14.LegalSort = 14
                legal14.Legal = String.Empty
                legal14.Block = String.Empty
                legal14.Lot = String.Empty
                legal14.CityID = 0
                legal14.SubdivisionID = 0
                legal14.LegalCompare = 0
                legal14.Page = 0
                legal14.SurveyName = String.Empty
                legal14.AbstractNumber = 0
                legal14.Twp = String.Empty
                legal14.Rge = String.Empty
                legal14.Sec = String.Empty
                legal14.Custom1 = String.Empty
                legal14.Custom2 = String.Empty
                legal14.Custom3 = String.Empty
                lstLegals.Add(legal14)
            End If

            If Not String.IsNullOrEmpty(strLegal15) Then
                strLegal15 = strLegal15 & strLegal15Cont
                Dim legal15 As New ConversionStorage.Domain.Legal
                legal15.DocID = intDocID
                legal15.Notes = strLegal15
                ' LegalSort 15 can only come from a row whose fifteen columns are all legal text.
                ' That row has no party names, so the StoreParties call for it receives an empty
                ' list.
                legal15.LegalSort = 15
                legal15.Legal = String.Empty
                legal15.Block = String.Empty
                legal15.Lot = String.Empty
                legal15.CityID = 0
                legal15.SubdivisionID = 0
                legal15.LegalCompare = 0
                legal15.Page = 0
                legal15.SurveyName = String.Empty
                legal15.AbstractNumber = 0
                legal15.Twp = String.Empty
                legal15.Rge = String.Empty
                legal15.Sec = String.Empty
                legal15.Custom1 = String.Empty
                legal15.Custom2 = String.Empty
                legal15.Custom3 = String.Empty
                lstLegals.Add(legal15)
            End If

            ' Legals are stored after the parties of the same row, with one call per row. This
            ' list is also empty when the row had no legal text.
            ConversionStorage.DataController.Legals.StoreLegals(lstLegals)
        End While

        ' The reader is closed after the last row. The connections stay open for the caller.
        drNames.Close()

        ' Disposing the commands does not close conSrc or conDest.
        cmdSource.Dispose()
        ' The reader close and both disposals run only when the loop ends normally. An exception
        ' raised inside the loop, for example a null DateFiled, leaves the method before any of
        ' these lines. Rows handled before that point have already been passed to the two store
        ' calls.
        cmdDest.Dispose()
    End Sub
#End Region
End Class
