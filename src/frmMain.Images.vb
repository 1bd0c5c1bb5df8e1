' Converts document images from two source layouts into the destination image store, under
' department, year, month-name and day folders taken from each document's record date, and records
' each page in the destination database. The Ralvonix routine reads joined document and image rows
' from the source. It locates each page's TIF inside a nested storage folder, then copies or moves
' it and saves an image record through DataController. The Garsatra routine reads instrument rows
' and creates any document that is missing, along with its event log entries and a default
' instrument. It then splits the matching multi-page TIFF into SplitImages and files each split
' page. Both set mWarning to False at the start, set it to True and return when required form
' input is empty, and take the copy, copy-and-skip or move choice from the radio buttons.
Imports IxneVan.ZENRATOR
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports ConversionStorage

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Page count that Garsatra trusts over the instrument's Qty column.
    ''' </summary>
    Public iActualPageCount As Integer

#Region "Ralvonix"
    '---------------------------------------------------- to convert ralvonix images --------------------------------
    Public Sub ConvertImagesRalvonix(ByVal conSrc As System.Data.OleDb.OleDbConnection, ByVal conDest As System.Data.SqlClient.SqlConnection)
        Dim curCommand As New OleDbCommand, curCommandSQL As New SqlCommand, mAdapCopy As New OleDbDataAdapter, mDT As New DataTable, sql As String, dr As OleDbDataReader
        Dim DeptID As Integer, srcImagePath As String, DocID As Integer, mDeptName As String
        Dim imgFolder As String, mInstrumentPageLocation As String, DestImagePath As String, imagefilename As String
        Dim docNumber, mFaceID As String
        Dim RecDate As DateTime, pgno As Integer
        Dim sBook As String, sPage As String, sIndexPath As String, sPageno As String, sActrevision As String
        Dim diSrcImage As DirectoryInfo, fiSrcImage As FileInfo
        Dim image As Domain.Image

        curCommand.Connection = conSrc
        curCommandSQL.Connection = conDest

        '---------------------------------------------------- get deaprtmentID from SQL database --------------------------

        mWarning = False

        'Get the image resource path
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        curCommandSQL.CommandText = sql
        ' The resource_path option plus "\Images\" is the root under which every department's
        ' dated folders are created.
        imgFolder = curCommandSQL.ExecuteScalar & "\Images\"

        'Make sure those are filled in
        mDeptName = cboDepartments.Text & vbNullString

        ' Only the department is checked here; an empty source image path is not rejected by this
        ' routine.
        If String.IsNullOrEmpty(mDeptName) Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
            Return
        End If

        DeptID = GetDepartmentID(conDest, mDeptName)

        '-----------------------------------------------------------------------------
        sql = "SELECT FD_BEE5029A, DocGUID, ActRevision, StorageRevLocationSubID,StorageRev, SourceFileName, PageNo, dbo.FD_Images.CreatedOn FROM dbo.FD_Documents INNER JOIN dbo.FD_Images ON dbo.FD_Documents.GUID = dbo.FD_Images.DocGUID AND dbo.FD_Documents.ActRevision = dbo.FD_Images.RevNo ORDER BY FD_BEE5029A, SourceFileName, PageNo"
        curCommand.CommandText = sql

        dr = curCommand.ExecuteReader
        '-----------------------------------------------------------------------------

        Do While dr.Read
            srcImagePath = Me.txtSrcImages.Text
            If Not srcImagePath.EndsWith("\") Then
                srcImagePath = srcImagePath & "\"
            End If

            sBook = String.Empty
            sPage = String.Empty
            sActrevision = String.Empty
            mFaceID = String.Empty
            sPageno = String.Empty

            pgno = 0
            If Not IsDBNull(dr("PageNo")) Then
                sPageno = dr("PageNo").ToString
                ' Val tolerates non-numeric text, so pgno becomes 0 instead of throwing; PageNo 3
                ' gives pgno 3 and sPageno "0003", which is used in the destination file name.
                pgno = CInt(Val(sPageno))
                sPageno = sPageno.PadLeft(4, "0")
            End If

            docNumber = String.Empty
            If Not IsDBNull(dr("FD_BEE5029A")) Then
                docNumber = Trim(dr("FD_BEE5029A"))
            End If

            If Not IsDBNull(dr("SourceFileName")) Then
                mFaceID = Trim(dr("SourceFileName"))
            End If

            ' The storage folder parts come from padded values: sub-ID 12 becomes "00000012" and
            ' StorageRev 5 becomes "00000005.REV", with the document GUID plus ".FDD" between
            ' them.
            sBook = dr("StorageRevLocationSubID").ToString
            sBook = sBook.PadLeft(8, "0")
            sPage = Trim(dr("DocGUID")) & ".FDD"
            sActrevision = dr("StorageRev").ToString
            sActrevision = sActrevision.PadLeft(8, "0") & ".REV"

            '--------------------------------------------------------------------------- get DocID -------------------------------------------------------------------------

            If Not String.IsNullOrEmpty(docNumber) Then
                ' Rows with a document number but no matching destination document get DocID 0 and
                ' are logged in the Else branch below.
                DocID = GetDocID(conDest, docNumber, DeptID)
            Else
                DocID = 0
                mInstrumentPageLocation = mDeptName & "\Exceptions"
                WriteLogEntry("No Document number accompanying SourceFileName " & dr("SourceFileName") & " PageNo " & dr("PageNo"))
            End If

            ' The resulting path is source\00000012\<guid>.FDD\00000005.REV\Files\, and only its
            ' top level is searched.
            sIndexPath = srcImagePath & sBook & "\" & sPage & "\" & sActrevision & "\Files\"

            If DocID > 0 Then
                RecDate = GetRecordDate(conDest, DocID)
                ' In the format string each "\\" yields a literal backslash, so the date becomes
                ' three nested folders: the year, the abbreviated month name and the two-digit
                ' day.
                mInstrumentPageLocation = mDeptName & "\" & Format(RecDate, "yyyy\\MMM\\dd")
                DestImagePath = imgFolder & mInstrumentPageLocation

                '------------------------------------------------------------------------------- Getting tiff path --------------------------------------------------------------------------
                diSrcImage = New DirectoryInfo(sIndexPath)
                Me.UpdateStatus("Converting images for doc " + docNumber, False)
                If diSrcImage.Exists Then
                    For Each fiSrcImage In diSrcImage.GetFiles("*.TIF", SearchOption.TopDirectoryOnly)
                        '(file exists)
                        If Not System.IO.Directory.Exists(DestImagePath) Then
                            '(does not exist)
                            '(needs to be created)
                            System.IO.Directory.CreateDirectory(DestImagePath)
                        End If

                        imagefilename = docNumber & "-" & sPageno & ".tif"

                        ' Only the file whose name exactly matches SourceFileName, including case,
                        ' is handled; Exit For stops the scan after it.
                        If fiSrcImage.Name = mFaceID Then

                            'Copy/move file
                            If System.IO.File.Exists(fiSrcImage.FullName) Then
                                ' With radCopy the destination is overwritten. With radCopySkip,
                                ' copying without overwrite throws when the file exists and only a
                                ' log line is written. Otherwise the file is moved, and Move also
                                ' throws if the target exists.
                                If radCopy.Checked Then
                                    'to overwrite if file exists
                                    If System.IO.File.Exists(DestImagePath & "\" & imagefilename) Then
                                        Try
                                            System.IO.File.Copy(fiSrcImage.FullName, DestImagePath & "\" & imagefilename, True)
                                        Catch ex As Exception
                                            WriteLogEntry("Overwriting file " & imagefilename)
                                        End Try
                                    Else
                                        System.IO.File.Copy(fiSrcImage.FullName, DestImagePath & "\" & imagefilename, True)
                                    End If
                                ElseIf radCopySkip.Checked Then
                                    Try
                                        System.IO.File.Copy(fiSrcImage.FullName, DestImagePath & "\" & imagefilename)
                                    Catch ex As Exception
                                        WriteLogEntry(imagefilename & " image file already exists")
                                    End Try
                                Else
                                    Try
                                        System.IO.File.Move(fiSrcImage.FullName, DestImagePath & "\" & imagefilename)
                                    Catch ex As Exception
                                        WriteLogEntry(imagefilename & " image file already exists")
                                    End Try
                                End If
                            Else
                                WriteLogEntry(docNumber & "> File not found: " & fiSrcImage.FullName)
                            End If

                            ' The image record is stored even when the copy or move above failed
                            ' or was skipped, so it can point at a file left over from an earlier
                            ' run.
                            Try
                                image = New Domain.Image
                                image.DocID = DocID
                                image.RelativePath = mInstrumentPageLocation
                                image.FileName = imagefilename
                                image.PageNumber = pgno
                                DataController.Images.StoreImage(image)
                            Catch storageEx As Exception
                                WriteLogEntry(imagefilename & " exception occurred working with image: " & storageEx.Message)
                            End Try

                            Exit For
                        End If

                    Next
                End If
            Else
                WriteLogEntry(docNumber & " no document found for image file " & dr("SourceFileName") & " PageNo " & dr("PageNo"))
            End If

        Loop

        If chkSearch.Checked Then
            sql = 1
        Else
            sql = 0
        End If

        ' Only the reader and commands are released here; both connections belong to the caller
        ' and stay open.
        dr.Close()
        curCommand.Dispose()
        curCommandSQL.Dispose()

    End Sub
#End Region

#Region "Garsatra"
    Public Sub ConvertImagesGarsatra(ByVal conSrc As System.Data.OleDb.OleDbConnection, ByVal conDest As System.Data.SqlClient.SqlConnection)
        'Fields needed
        Dim srcImagePath As String, imgFolder As String, ImagePath As String
        Dim DeptID As Integer, DocID As Integer, FaceID As String, PageNum As Integer, CurInstID As Integer, QTY As Integer
        Dim ImageID As Integer
        Dim curCommand As New SqlCommand, srcCommand As New OleDbCommand, imgCommand As New OleDbCommand
        Dim fiSourceImage As IO.FileInfo, diSourceImageDir As IO.DirectoryInfo
        Dim mAdapCopy As New OleDbDataAdapter
        Dim dr As OleDbDataReader, mDT As New DataTable
        Dim RecDate As DateTime, instFileDir As String, sql As String, index As Integer, spostpath As String
        Dim fileName As String, splitImagePath As String, tiffImagePath As String
        Dim sBook As String, sPage As String, sIndexPath As String, sInstTIFF As String, sTiffPlaceholder As String
        ' Splits each instrument's multi-page TIFF into single-page files in the SplitImages
        ' folder.
        Dim TIFFUtil As New ZENRATOR.TIFFUtility
        Dim imageRedactions As New ZENRATOR.ImageRedactions

        Dim strCivCase As String = ""
        Dim strInstType As String = ""
        Dim cont As Integer = 0

        '-------------------------------------------------------------------------------------------------------------------------------

        Dim sqlQuery As String

        Dim docEx As Exception
        Dim startdate As String
        Dim deptname As String
        Dim dep As String

        Dim pg As FileInfo

        Dim diSearchImages As IO.DirectoryInfo
        Dim day As DateTime

        '------------------------------------------------------------------------------------------------------------------------------

        curCommand.Connection = conDest
        srcCommand.Connection = conSrc

        'Need a separate connection for Imaging documents
        imgCommand.Connection = conSrc

        mWarning = False


        ' A department is not required here, so an empty selection is passed to GetDepartmentID
        ' and used as the folder name.
        If txtSrcImages.Text = "" Then
            MessageBox.Show("Please enter the path to the image folder.")
            txtSrcImages.Focus()
            mWarning = True
            Return
        End If


        deptname = cboDepartments.Text
        DeptID = GetDepartmentID(conDest, deptname)

        srcImagePath = txtSrcImages.Text
        If Not srcImagePath.EndsWith("\") Then
            srcImagePath = srcImagePath & "\"
        End If
        ' Split pages are written beneath the source folder and accumulate there across documents,
        ' because the page search below reads this one shared folder.
        tiffImagePath = srcImagePath & "SplitImages\"


        '--------------------------------------------------------------------------------------------------------------------------------

        'Check the database to get the image resource path
        sql = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        curCommand.CommandText = sql
        imgFolder = curCommand.ExecuteScalar & "\Images\"
        'Add the path to be saved

        '------------------------------------------------------------------------------------------------------------------------------

        sql = "SELECT * FROM none_Instruments WHERE Book <> '' AND Page <> '' ORDER BY Book, Page"
        srcCommand.CommandText = sql
        mAdapCopy.SelectCommand = srcCommand
        mAdapCopy.Fill(mDT)

        ' The reader executes the same query again, and rows are processed in Book, Page order.
        dr = srcCommand.ExecuteReader

        While dr.Read


            '------------------------------------------------------------------------ start doc ----------------------------------------------------

            FaceID = Trim(dr("FeeNum")) & ""
            ' A null DateFiled cannot convert to DateTime, so such a row raises an exception and
            ' ends the run.
            RecDate = dr("DateFiled")
            '############## Get DocID from SQL ############################
            DocID = GetDocID(conDest, FaceID, RecDate)

            sBook = Trim(dr("Book"))
            sPage = Trim(dr("Page"))
            ' Book "12" and Page "34" give "12-34.tif", the name of the instrument's multi-page
            ' TIFF in the top level of the source folder.
            sIndexPath = sBook & "-" & sPage
            sInstTIFF = sIndexPath & ".tif"
            sTiffPlaceholder = sInstTIFF
            '######################################## Create physical document if not already in db #######################################'

            diSearchImages = New IO.DirectoryInfo(srcImagePath)
            ' Val turns a null or text Qty into 0, and "5 pages" into 5.
            QTY = CInt(Val(dr("Qty") & ""))
            'Create doc and instrument If they do Not exist
            If DocID = 0 Then

                'Set the record date As the Sd date
                day = DateValue("1/1/1900")
                ' The placeholder date is stored as the record date, so new documents' images go
                ' to that date's folder, because RecDate is re-read from the database below.
                startdate = day.ToShortDateString

                'Create doc

                dep = cboDepartments.Text()
                ' The document insert is not wrapped in Try, so a failure here stops the whole
                ' conversion, while the event log inserts below only log their errors.
                sql = "INSERT INTO Documents ([DocNumber], [DepartmentID], [RecordDateTime], [CreateDateTime], [CreatorID], [LastModDateTime]) VALUES ('" & SqlSafe(FaceID) & "', " & DeptID & ", '" & startdate & "', '" & Now.ToShortDateString & " " & Now.ToLongTimeString & "', " & 1 & ", '" & Now.ToShortDateString & " " & Now.ToLongTimeString & "')"
                curCommand.CommandText = sql
                curCommand.ExecuteNonQuery()

                'Get the DocID
                DocID = GetDocID(conDest, FaceID)

                sql = "INSERT INTO EventLog ([Title], [UserID], [EventDateTime], [Details], [ItemType], [ItemID], [Workstation]) VALUES ('Document Converted', " & 1 & ", '" & Now.ToLongTimeString & " " & Now.ToShortDateString & "', 'Document was created via image conversion.', " & 2 & ", " & DocID & ", '" & GetMachineName() & "')"
                curCommand.CommandText = sql
                Try
                    curCommand.ExecuteNonQuery()
                Catch docEx
                    WriteLogEntry(FaceID & "> " & docEx.Message)
                End Try

                sql = "INSERT INTO EventLog ([Title], [UserID], [EventDateTime], [Details], [ItemType], [ItemID], [WorkflowTaskID]) VALUES ('" + ("Created") + "', " + CStr(1) + ", '" & startdate & "', '" + ("Document created.") + "', " + CStr(2) + ", " + CStr(DocID) + ", " & 1 & ")"
                curCommand.CommandText = sql
                Try
                    curCommand.ExecuteNonQuery()
                Catch docEx
                    WriteLogEntry(FaceID & "> " & docEx.Message)
                End Try


                'Get the default 'IMAGE ONLY' instrument ID
                CurInstID = GetInstIDByCode(conDest, "IMAGE ONLY")

                'Create the default instrument
                If CurInstID = 0 Then
                    sql = "INSERT INTO Instruments ([Name], [Code], [IsDocumentType], [Active], [CanRelease]) VALUES ('IMAGE ONLY', 'IMAGE ONLY', " & 1 & ", " & 1 & ", " & 0 & ")"

                    curCommand.CommandText = sql
                    curCommand.ExecuteNonQuery()
                    CurInstID = GetInstIDByCode(conDest, "IMAGE ONLY")
                End If


                'Add the default instrument
                sql = "INSERT INTO DocInstruments ([DocID], [InstrumentID], [Book], [Page], [IsPrimary]) VALUES (" & DocID & ", " & CurInstID & ", '" & SqlSafe(sBook) & "', '" & SqlSafe(sPage) & "', " & 1 & ")"
                curCommand.CommandText = sql
                curCommand.ExecuteNonQuery()
            End If
            ' Reading the date back from the database gives existing documents their stored record
            ' date, which determines the destination folder.
            RecDate = GetRecordDate(conDest, DocID)
            spostpath = deptname

            instFileDir = spostpath & "\" + Format(RecDate, "yyyy\\MMM\\dd")
            ImagePath = imgFolder + instFileDir
            ' The dated folder is created before any image is found, so it can exist even when no
            ' page is filed for the document.
            If Not System.IO.Directory.Exists(ImagePath) Then
                '(does not exist)
                '(needs to be created)
                System.IO.Directory.CreateDirectory(ImagePath)
            End If

            Me.UpdateStatus("Converting images for doc " + FaceID, False)

            If diSearchImages.Exists Then

                splitImagePath = String.Empty
                For Each fiSourceImage In diSearchImages.GetFiles("*.*", SearchOption.TopDirectoryOnly)

                    ' This comparison ignores case, unlike the exact page-name match below; only
                    ' the first matching file is split.
                    If fiSourceImage.Name.ToUpper = sTiffPlaceholder.ToUpper Then

                        sTiffPlaceholder = fiSourceImage.FullName

                        Dim relativeFolder As String = sTiffPlaceholder.Substring(0, sTiffPlaceholder.LastIndexOf("\"))
                        splitImagePath = tiffImagePath
                        relativeFolder = relativeFolder.Replace(srcImagePath, "")

                        If Not (splitImagePath.EndsWith("\")) Then
                            splitImagePath = splitImagePath & "\"
                        End If

                        'Check if path exists; if not then create
                        If Not Directory.Exists(tiffImagePath) Then
                            Directory.CreateDirectory(tiffImagePath)
                        End If

                        'Split MultiPage Tiff
                        imageRedactions.Connection = conSrc

                        ' The split pages are then looked for as FaceID-0001.tif, FaceID-0002.tif
                        ' and so on, in tiffImagePath.
                        TIFFUtil.SplitMultiPageTiff(sTiffPlaceholder, FaceID, tiffImagePath)
                        Exit For

                    End If

                Next

                '################################ Get list of the tiff files ##########################################################################################
                If splitImagePath <> "" Then

                    diSourceImageDir = New IO.DirectoryInfo(splitImagePath)

                    index = 0

                    'Adjust the PageQty if it is greater than the actual page count
                    If QTY < iActualPageCount Then
                        WriteLogEntry(FaceID & " has " & iActualPageCount - QTY & " more images than indicated in the database.")
                        QTY = iActualPageCount
                    ElseIf QTY > iActualPageCount Then
                        WriteLogEntry(FaceID & " has " & QTY - iActualPageCount & " fewer images than indicated in the database.")
                        QTY = iActualPageCount
                    End If
                    For i = 1 To QTY
                        ' FaceID "A100" and page 7 give "A100-0007.tif", which is both the
                        ' split-page name searched for and the destination file name.
                        fileName = FaceID & "-" & i.ToString.PadLeft(4, "0") & ".tif"
                        PageNum = i
                        'Copy/move file
                        For Each pg In diSourceImageDir.GetFiles("*.*", SearchOption.TopDirectoryOnly)
                            If pg.Name = fileName Then
                                ' Counts pages actually found, so the check after the loop can
                                ' report documents with missing split pages.
                                index = index + 1
                                If System.IO.File.Exists(pg.FullName) Then
                                    If radCopy.Checked Then
                                        'to overwrite if file exists
                                        If System.IO.File.Exists(ImagePath & "\" & fileName) Then
                                            Try
                                                System.IO.File.Copy(pg.FullName, ImagePath & "\" & fileName, True)
                                            Catch ex As Exception
                                                WriteLogEntry("Overwriting file " & fileName)
                                            End Try
                                        Else
                                            System.IO.File.Copy(pg.FullName, ImagePath & "\" & fileName, True)
                                        End If
                                    ElseIf radCopySkip.Checked Then
                                        'To skip if file exists
                                        Try
                                            System.IO.File.Copy(pg.FullName, ImagePath & "\" & fileName)
                                        Catch ex As Exception
                                            WriteLogEntry(fileName & " image file already exists")
                                        End Try
                                    Else
                                        'If not a copy; then move the file
                                        Try
                                            System.IO.File.Move(pg.FullName, ImagePath & "\" & fileName)
                                        Catch ex As Exception
                                            WriteLogEntry(fileName & " image file already exists")
                                        End Try
                                    End If


                                    ' The existing-row check by DocID and PageNumber lets a rerun
                                    ' refile files without inserting duplicate image rows.
                                    sqlQuery = "SELECT ImageID FROM Images WHERE DocID = " & DocID & " AND PageNumber = " & PageNum

                                    curCommand.CommandText = sqlQuery
                                    ' A missing row gives Nothing, which concatenates to an empty
                                    ' string that Val turns into 0.
                                    ImageID = CType(Val(curCommand.ExecuteScalar & ""), Integer)

                                    If ImageID = 0 Then
                                        'Insert Page records for each image
                                        If DocID > 0 Then
                                            sqlQuery = "INSERT INTO Images ([DocID], [RelativePath], [FileName], [PageNumber]) VALUES (" & DocID & ", '" & SqlSafe(instFileDir) & "', '" & SqlSafe(fileName) & "', " & PageNum & ")"
                                            curCommand.CommandText = sqlQuery
                                            curCommand.ExecuteNonQuery()
                                        Else
                                            WriteLogEntry("No document found for file " & pg.FullName)
                                        End If
                                    Else
                                        WriteLogEntry("Image record already exists for " & pg.FullName)
                                    End If
                                End If
                            End If
                        Next
                    Next
                    ' index can only fall short of QTY when expected page files were absent from
                    ' the split folder.
                    If index < QTY Then
                        WriteLogEntry(FaceID & " has fewer images from file " & sInstTIFF)
                    End If
                Else
                    WriteLogEntry(FaceID & " no image file " & sInstTIFF & " was found in the source directory.")
                End If

            End If


        End While

        ' The connections passed in are left open for the caller; only the reader and the commands
        ' created here are released.
        dr.Close()
        curCommand.Dispose()
        srcCommand.Dispose()
        imgCommand.Dispose()

        '--------------------------------------------------------- end Garsatra -------------------------------------------------------------------------


    End Sub


#End Region

End Class
