' Copies records from a source database into the SQL Server destination connection.
' ConvertOracleDocs reads DOCUMENT rows over ODBC in DOCUMENTID order. For each row it resolves
' the creator and modifier to destination user IDs, parses both timestamps, and pulls the document
' bytes from DOCUMENTDATA or, failing that, DOCUMENTDATA2. ConvertLegals and ConvertParties read
' none_INST_INDEX over OLE DB, filtered by GrantCode (3 for legals, 1 for grantors, 2 for
' grantees), and map each FeeNum to a destination document ID within the department chosen in
' cboDepartments. They then store the rows through DataController, numbering each document's rows
' from 1, and rely on ordering by FeeNum, LineNumber to keep those rows together.
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Flushed in the Finally block after every store attempt in ConvertLegals and ConvertParties,
	''' so it must already be open before either runs.
	''' </summary>
	Private mLogWriter As StreamWriter

#Region "Oracle-specific"
	''' <summary>
	''' conSrc has to be an OdbcConnection at run time because it is assigned to
	''' OdbcCommand.Connection. Both connections are expected open on entry and are left open on
	''' exit.
	''' </summary>
	Public Sub ConvertOracleDocs(ByVal conSrc As DbConnection, ByVal conDest As SqlConnection)
		Dim cmd As OdbcCommand
		Dim dataCmd As OdbcCommand
		' Built from conDest's connection string so destCmd gets its own open connection, separate
		' from the one docDataCmd uses; it is the only connection this method closes.
		Dim conDest2 As New SqlConnection
		Dim destCmd As SqlCommand
		Dim docDataCmd As SqlCommand
		cmd = New OdbcCommand
		dataCmd = New OdbcCommand
		destCmd = New SqlCommand
		docDataCmd = New SqlCommand

		Dim docCounter As Integer
		Dim docSize As Decimal
		Dim preserveName As String
		Dim imageFilePath As String
		Dim docData As Byte()
		Dim docID As Integer
		Dim lastDocID As Integer
		Dim pageCounter As Integer
		Dim dataReader As OdbcDataReader
		Dim trackingNum As String
		Dim lastTrackNum As String
		Dim dataTypeTable As String
		Dim modUserName As String
		Dim modUserID As Integer

		Dim crtUserName As String
		Dim crtUserID As Integer
		Dim modDate As Date
		Dim crtDate As Date
		Dim docType As String
		Dim docTypeCode As String
		Dim docTitle As String
		Dim docComment As String
		Dim docFormat As String = String.Empty
		Dim docPath As String = String.Empty

		' Initialize some variables.
		lastTrackNum = String.Empty
		imageFilePath = String.Empty
		docID = 0
		' Starts empty, so no DOCUMENTID lower bound is added unless a value is set before
		' sqlWhere is built.
		Dim cutoffTrackNum As String = String.Empty
		Dim sqlWhere As String = String.Empty
		docCounter = 1
		pageCounter = 0
		dataTypeTable = String.Empty
		preserveName = String.Empty
		docType = String.Empty
		docTypeCode = String.Empty
		docTitle = String.Empty
		docSize = 0
		' Starts empty, so no TOP clause is added unless a row limit is set before sqlTop is
		' built.
		Dim numDocs As String = String.Empty
		Dim sqlTop As String = String.Empty
		docComment = String.Empty
		lastDocID = 0

		' Command object for the source connection.
		cmd.Connection = conSrc
		' Open the second connection, to the same database as conDest.
		conDest2.ConnectionString = conDest.ConnectionString
		conDest2.Open()
		destCmd.Connection = conDest2
		' Second command object for the source connection.
		dataCmd.Connection = conSrc
		' Command object for the destination connection.
		docDataCmd.Connection = conDest

		Dim sql As String = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
		docDataCmd.CommandText = sql
		' Appends the Images folder to the configured resource path; a stored value of C:\Res
		' gives C:\Res\Images\.
		imageFilePath = docDataCmd.ExecuteScalar & "\Images\"
		If Not String.IsNullOrEmpty(cutoffTrackNum) Then
			sqlWhere = "AND DOCUMENTID >= '" & cutoffTrackNum & "' "
		Else
			sqlWhere = String.Empty
		End If
		' ALL, all and * mean no limit; any other non-empty value such as 500 produces "SELECT Top
		' 500 * FROM DOCUMENT ...".
		If numDocs = "ALL" Or numDocs = "all" Or numDocs = "*" Then numDocs = String.Empty
		If Not String.IsNullOrEmpty(numDocs) Then
			sqlTop = " Top " & numDocs
		End If

		' Keeps only idoc formats, skips titles starting with TN and formats ending in MA.
		' sqlWhere ends with a space so ORDER BY stays separated from the filter.
		sql = "SELECT" & sqlTop & " * FROM DOCUMENT WHERE DOCUMENTFORMAT LIKE 'application/idoc%' AND DOCUMENTTITLE NOT LIKE 'TN%' AND DOCUMENTFORMAT NOT LIKE '%MA' " & sqlWhere & "ORDER BY DOCUMENTID"
		cmd.CommandText = sql
		dataReader = cmd.ExecuteReader

		Dim oraDocData As Byte()
		Dim fromTable As String

		While (dataReader.Read())
			' Concatenating with String.Empty turns a DBNull DOCUMENTID into an empty string
			' instead of throwing.
			trackingNum = dataReader("DOCUMENTID") & String.Empty
			'get the user IDs
			modUserName = dataReader("MODIFIEDBY") & String.Empty
			' Each row does two user lookups against the destination, one for the modifier and one
			' for the creator.
			modUserID = GetUserID(conDest, modUserName)
			crtUserName = dataReader("CREATEDBY") & String.Empty
			crtUserID = GetUserID(conDest, crtUserName)
			' Convert the creation datetime string to a date.
			crtDate = CType(DateValue(CType(dataReader("CREATEDATE"), String)) & " " & TimeValue(CType(dataReader("CREATEDATE"), String)), DateTime)
			' Convert the modification datetime string to a date.
			modDate = CType(DateValue(CType(dataReader("MODIFICATIONDATE"), String)) & " " & TimeValue(CType(dataReader("MODIFICATIONDATE"), String)), DateTime)

			fromTable = String.Empty
			' Check to see whether the data is in the DOCUMENTDATA or DOCUMENTDATA2 table.
			sql = "SELECT DOCUMENTDATA FROM DOCUMENTDATA WHERE DOCUMENTID = '" & SqlSafe(trackingNum) & "'"
			dataCmd.CommandText = sql
			' ExecuteScalar returns Nothing when no row matches, so a document missing from
			' DOCUMENTDATA is looked up in DOCUMENTDATA2 instead.
			oraDocData = dataCmd.ExecuteScalar
			If oraDocData IsNot Nothing Then
				fromTable = "DOCUMENTDATA"
			Else
				fromTable = "DOCUMENTDATA2"
			End If

			' Retrieve the data to load into the database.
			sql = "SELECT DOCUMENTDATA FROM " & fromTable & " WHERE DOCUMENTID = '" & SqlSafe(trackingNum) & "'"
			dataCmd.CommandText = sql
			' Re-reads the bytes from whichever table was chosen; the result is Nothing when
			' neither table holds the DOCUMENTID.
			docData = dataCmd.ExecuteScalar

			Dim df As String = Now.ToShortDateString
			Dim dc As String = Now.ToShortDateString
			Dim dm As String = String.Empty

		End While
		' Close the Oracle reader.
		dataReader.Close()
		' The command objects and the second connection are released here; conSrc and conDest are
		' left open for the caller.
		dataCmd.Dispose()
		' The reader is closed first because conSrc cannot be used by other commands while it is
		' open.
		cmd.Dispose()
		destCmd.Dispose()
		docDataCmd.Dispose()
		conDest2.Close()
	End Sub
#End Region
#Region "MS Access-specific"
	''' <summary>
	''' Needs a department in cboDepartments. Each GrantCode 3 row becomes one Legal whose Notes
	''' hold the trimmed Name text and whose LegalSort is the row's position within its FeeNum.
	''' </summary>
	Public Sub ConvertLegals(ByVal conSrc As OleDb.OleDbConnection, ByVal conDest As SqlConnection)
		Dim cmd As New OleDb.OleDbCommand, dataCmd As New OleDb.OleDbCommand
		Dim destCmd As New SqlClient.SqlCommand
		Dim da As New OleDb.OleDbDataAdapter
		Dim dt As New DataTable
		Dim dataReader As OleDbDataReader
		'Set connections for command objects
		cmd.Connection = conSrc
		dataCmd.Connection = conSrc
		destCmd.Connection = conDest

		'Department string for display purposes
		Dim deptName As String

		' Reset on every call and set True only when no department is chosen, so the caller can
		' tell the run was skipped.
		mWarning = False
		If cboDepartments.Text = "" Then
			MessageBox.Show("Please select a department from the list.", "No Department Selected")
			mWarning = True
		Else
			deptName = cboDepartments.Text
			Dim deptID As Integer = modConversion.GetDepartmentID(conDest, deptName)


			'------------------------------------------------------------------------------------
			'				get the unplatted legals and convert them
			'------------------------------------------------------------------------------------

			Dim sql As String = "SELECT * FROM none_INST_INDEX WHERE GrantCode = 3 ORDER BY FeeNum, LineNumber"
			' The sort by FeeNum then LineNumber keeps all rows of one document adjacent, which
			' the per-document counter below depends on.
			cmd.CommandText = sql
			dataReader = cmd.ExecuteReader

			Dim entryCounter As Integer

			Dim newDocID As Integer
			Dim lastTrackNum As String
			Dim winTitle As String

			While dataReader.Read()
				winTitle = String.Empty

				'instantiate a new instance of our DirtyFieldData class to hold our instrument information
				Dim dirtyFields As New List(Of DirtyFieldData)
				Dim dirtyField As DirtyFieldData
				Dim fieldName As String = "FeeNum"
				Dim docNumber As String = String.Empty

				If Not String.IsNullOrEmpty(fieldName) Then
					If Not IsDBNull(dataReader(fieldName)) Then
						' A DBNull FeeNum leaves docNumber empty; other values are trimmed of
						' surrounding spaces.
						docNumber = Trim(CType(dataReader(fieldName), String))
					End If
					dirtyField = New DirtyFieldData
					dirtyField.DataType = ConvertedDataType.String
					dirtyField.FieldName = "DocNumber"
					dirtyField.SingleValue = docNumber
					dirtyFields.Add(dirtyField)
				End If

				' Resolves the FeeNum to a destination document in the selected department. Only a
				' positive result is treated as found further down.
				newDocID = modConversion.GetDocID(conDest, docNumber, deptID)
				Dim indexNumber As String
				indexNumber = ""

				'this is the lot description
				Dim strSort As String = String.Empty
				' Restarts numbering when FeeNum changes: FeeNums A, A, B give Sort values 1, 2,
				' 1.
				If docNumber <> lastTrackNum Then
					entryCounter = 0
				End If
				entryCounter += 1
				strSort = CType(entryCounter, String)
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.Numeric
				dirtyField.FieldName = "Sort"
				dirtyField.SingleValue = strSort
				dirtyFields.Add(dirtyField)

				fieldName = "Name"
				Dim fieldData As String = String.Empty
				If Not String.IsNullOrEmpty(fieldName) Then
					If Not IsDBNull(dataReader(fieldName)) Then
						fieldData = Trim(CType(dataReader(fieldName), String))
					End If
				End If
				Dim cityID As Integer = 0
				Dim subdivisionID As Integer = 0
				winTitle = "Converting unplatted legal " & strSort & " for doc " & docNumber
				UpdateStatus(winTitle, False)

				' Apart from the document, notes and sort position, every field is blank or zero;
				' CityID and SubdivisionID are both 0.
				Dim thisLegal As New Legal() With {.DocID = newDocID, .CityID = cityID, .SubdivisionID = subdivisionID, _
																		.Lot = String.Empty, .Block = String.Empty, .Twp = String.Empty, .Rge = String.Empty, .Sec = String.Empty, _
																		.Legal = String.Empty, .Notes = fieldData, .Custom1 = String.Empty, .Custom2 = String.Empty, .Custom3 = String.Empty, .LegalSort = entryCounter,
																		.SurveyName = String.Empty, .AbstractNumber = 0, .Page = 0, .LegalCompare = 0L}
				' Save the info in the "legals" table.
				If newDocID > 0 Then
					Try
						DataController.Legals.StoreLegal(thisLegal)
					Catch ex As Exception
						WriteLogEntry(docNumber & "> exception occurred writing legal record: " & ex.Message)
					Finally
						' Runs whether StoreLegal succeeds or throws, so the log is flushed after
						' every attempt.
						mLogWriter.Flush()
					End Try
				Else
					' Rows whose FeeNum has no destination document are logged and not stored, and
					' the loop continues.
					WriteLogEntry("No document found for legal entry")
				End If
				' Remembered for the next row's comparison that decides whether entryCounter
				' restarts.
				lastTrackNum = docNumber

			End While
			dataReader.Close()
			cmd.Dispose()
			dataCmd.Dispose()
			destCmd.Dispose()
		End If

	End Sub


	''' <summary>
	''' Needs a department in cboDepartments. Makes two passes over none_INST_INDEX, grantors
	''' (GrantCode 1) then grantees (GrantCode 2), turning each row into a Party stored against its
	''' document.
	''' </summary>
	Public Sub ConvertParties(ByVal conSrc As OleDb.OleDbConnection, ByVal conDest As SqlConnection)
		Dim cmd As New OleDb.OleDbCommand
		Dim destCmd As New SqlClient.SqlCommand
		Dim thisParty As Party
		Dim da As New OleDb.OleDbDataAdapter
		Dim dt As New DataTable
		Dim dataReader As OleDbDataReader
		Dim grantees As New List(Of Party)
		' Collects every Party built in both passes, including those not stored because no
		' document was found.
		Dim allParties As New List(Of Party)
		Dim countVal As Integer
		'set up the connections for our command objects
		cmd.Connection = conSrc
		destCmd.Connection = conDest

		'department string for display purposes
		Dim deptName As String


		mWarning = False


		If cboDepartments.Text = "" Then
			MessageBox.Show("Please select a department from the list.", "No Department Selected")
			mWarning = True
		Else
			'get department ID
			deptName = cboDepartments.Text
			Dim deptID As Integer = modConversion.GetDepartmentID(conDest, deptName)


			'------------------------------------------------------------------------------------
			'				get the grantors and convert them
			'------------------------------------------------------------------------------------


			Dim sql As String = "SELECT * FROM none_INST_INDEX WHERE GrantCode = 1 ORDER BY FeeNum, LineNumber"
			cmd.CommandText = sql
			dataReader = cmd.ExecuteReader

			Dim newDocID As Integer
			Dim lastTrackNum As String
			Dim subTypeCode As String
			Dim winTitle As String

			While dataReader.Read()
				'instantiate a new instance of our DirtyFieldData class to hold our instrument information
				Dim dirtyFields As New List(Of DirtyFieldData)
				Dim dirtyField As DirtyFieldData
				Dim fieldName As String = "FeeNum"
				Dim docNumber As String = String.Empty

				If Not String.IsNullOrEmpty(fieldName) Then
					If Not IsDBNull(dataReader(fieldName)) Then
						docNumber = Trim(CType(dataReader(fieldName), String))
					End If
				End If
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.String
				dirtyField.FieldName = "DocNumber"
				dirtyField.SingleValue = docNumber
				dirtyFields.Add(dirtyField)

				' Same lookup as in ConvertLegals; its result decides below whether the party is
				' stored or only logged.
				newDocID = modConversion.GetDocID(conDest, docNumber, deptID)
				' This document is linked to a grantor.
				fieldName = "Name"
				Dim fieldData As String = String.Empty
				If Not String.IsNullOrEmpty(fieldName) Then
					If Not IsDBNull(dataReader(fieldName)) Then
						fieldData = Trim(CType(dataReader(fieldName), String))
					End If
				End If
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.String
				dirtyField.FieldName = "PartyName"
				dirtyField.SingleValue = fieldData
				dirtyFields.Add(dirtyField)

				' countVal numbers parties within a FeeNum: rows for A, A, B get SortOrder 1, 2,
				' 1.
				If docNumber <> lastTrackNum Then
					countVal = 0
				End If
				countVal += 1
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.Numeric
				dirtyField.FieldName = "SortOrder"
				dirtyField.SingleValue = CType(countVal, String)
				dirtyFields.Add(dirtyField)
				'set partyType
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.Numeric
				dirtyField.FieldName = "PartyType"
				' Grantors are coded as 1.
				dirtyField.SingleValue = "1"
				dirtyFields.Add(dirtyField)

				' The cleaner receives the document number, name, sort order and party type as
				' strings tagged with their data types, and returns the values actually stored.
				Dim cleanParty As CleanedUpParty = PartyTextCleaner.Clean(dirtyFields)

				' DocumentID comes straight from the lookup, while name, type and order come from
				' the cleaned result.
				thisParty = New Party With {.DocumentID = newDocID, .PartyName = cleanParty.PartyName, _
																.PartyType = cleanParty.PartyType, .SortOrder = cleanParty.SortOrder}
				allParties.Add(thisParty)
				winTitle = "Converting party " & subTypeCode & " for doc " & docNumber
				UpdateStatus(winTitle, False)

				' Create a record in the "parties" table.
				If newDocID > 0 Then
					Try
						DataController.Parties.StoreParty(thisParty)
					Catch ex As Exception
						WriteLogEntry(docNumber & "> exception occurred writing grantor record: " & thisParty.PartyName)
					Finally
						' Flushes after every store attempt, even when StoreParty throws.
						mLogWriter.Flush()
					End Try
				Else
					WriteLogEntry("No document found for grantor " & thisParty.PartyName)
				End If
				lastTrackNum = docNumber
			End While
			dataReader.Close()

			' Second pass over the same command for grantees; countVal is reused but reset on the
			' first change of FeeNum.
			sql = "SELECT * FROM none_INST_INDEX WHERE GrantCode = 2 ORDER BY FeeNum, LineNumber"
			cmd.CommandText = sql
			dataReader = cmd.ExecuteReader
			While dataReader.Read()
				' Declared inside the loop without an initializer, so VB keeps its value from one
				' iteration to the next, which lets it track the previous row's FeeNum.
				Dim lastGranteeNum As String
				Dim dirtyFields As New List(Of DirtyFieldData)
				Dim dirtyField As DirtyFieldData

				Dim fieldName As String = "FeeNum"
				Dim docNumber As String = String.Empty

				If Not String.IsNullOrEmpty(fieldName) Then
					If Not IsDBNull(dataReader(fieldName)) Then
						docNumber = Trim(CType(dataReader(fieldName), String))
					End If
				End If
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.String
				dirtyField.FieldName = "DocNumber"
				dirtyField.SingleValue = docNumber
				dirtyFields.Add(dirtyField)
				newDocID = modConversion.GetDocID(conDest, docNumber, deptID)

				' This document is linked to a grantee.
				fieldName = "Name"
				Dim fieldData As String = String.Empty
				If Not String.IsNullOrEmpty(fieldName) Then
					If Not IsDBNull(dataReader(fieldName)) Then
						fieldData = Trim(CType(dataReader(fieldName), String))
					End If
				End If

				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.String
				dirtyField.FieldName = "PartyName"
				dirtyField.SingleValue = fieldData
				dirtyFields.Add(dirtyField)
				'reset counter if new document is being parsed
				If docNumber <> lastGranteeNum Then
					countVal = 0
				End If
				countVal += 1
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.Numeric
				dirtyField.FieldName = "SortOrder"
				dirtyField.SingleValue = CType(countVal, String)
				dirtyFields.Add(dirtyField)
				'set the party type
				dirtyField = New DirtyFieldData
				dirtyField.DataType = ConvertedDataType.Numeric
				dirtyField.FieldName = "PartyType"
				' Grantees are coded as 2, matching grantors' 1 in the first pass.
				dirtyField.SingleValue = "2"
				dirtyFields.Add(dirtyField)

				Dim cleanParty As CleanedUpParty = PartyTextCleaner.Clean(dirtyFields)

				thisParty = New ConversionStorage.Domain.Party With {.DocumentID = newDocID, .PartyName = cleanParty.PartyName, _
																.PartyType = cleanParty.PartyType, .SortOrder = cleanParty.SortOrder}

				'add to our list
				allParties.Add(thisParty)
				winTitle = "Converting party " & subTypeCode & " for doc " & docNumber
				UpdateStatus(winTitle, False)
				' Save the record.
				If newDocID > 0 Then
					Try
						DataController.Parties.StoreParty(thisParty)
					Catch ex As Exception
						WriteLogEntry(docNumber & "> exception occurred writing party record: " & thisParty.PartyName)
					Finally
						mLogWriter.Flush()
					End Try
				Else
					WriteLogEntry(" no document found for grantee " & thisParty.PartyName)
				End If
				' Compared with the next grantee's FeeNum to decide whether countVal restarts.
				lastGranteeNum = docNumber
			End While
			dataReader.Close()
			' The commands are disposed here, while conSrc and conDest stay open for the caller.
			cmd.Dispose()
			destCmd.Dispose()
		End If

	End Sub
#End Region
End Class
