' Runs a data conversion from a source database file and a folder of text files into a SQL Server
' destination, driven from a settings form. The folder, file, server and log fields are saved
' through My.Settings and restored on load, and on load the destination's department names also
' fill a combo box. Convert builds the source and destination connections from template strings,
' opens an appending log, and then runs each checked conversion step in a fixed order. Each step
' gets either the OleDb file connection or the ODBC text connection, plus the SQL destination. The
' instrument steps pass source rows through InstrumentTextCleaner and store the results through
' DataController.
Imports System.IO
Imports ConversionStorage
Imports System.Data.SqlClient

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach the click and load handlers to
    ''' these controls.
    ''' </summary>
    Friend WithEvents linkSaveSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents grpAreas As System.Windows.Forms.GroupBox
    Friend WithEvents chkParcel As System.Windows.Forms.CheckBox
    Friend WithEvents chkRelated As System.Windows.Forms.CheckBox
    Friend WithEvents chkPartyAddress As System.Windows.Forms.CheckBox
    Friend WithEvents chkNames As System.Windows.Forms.CheckBox
    Friend WithEvents chkLegal As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocs As System.Windows.Forms.CheckBox
    Friend WithEvents chkCust As System.Windows.Forms.CheckBox
    Friend WithEvents chkSubdiv As System.Windows.Forms.CheckBox
    Friend WithEvents chkInst As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    Friend WithEvents chkSearch As System.Windows.Forms.CheckBox
    Friend WithEvents gbImageOptions As System.Windows.Forms.GroupBox
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radCopy As System.Windows.Forms.RadioButton
    Friend WithEvents txtSrcDatabase As System.Windows.Forms.TextBox
    Friend WithEvents btnSrcFile As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents dlgFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkImages As System.Windows.Forms.CheckBox

    ' Opened by Convert; WriteLogEntry writes through mLogWriter on top of it.
    Private mLogFile As FileStream
    ' When UpdateStatus last changed the status label.
    Private p_dtLastStatus As Date

    Public Sub WriteLogEntry(ByVal msg As String)
        ' Log lines go through mLogWriter, but the check is made on the FileStream under it. So
        ' once Convert's Finally has closed the writer and its stream, later calls fall through to
        ' the debug message.
        If mLogFile.CanWrite Then
            mLogWriter.WriteLine(msg)
        Else
            Debug.WriteLine("Can't write to log")
        End If
    End Sub

    Public Sub UpdateStatus(ByVal Message As String, Optional ByVal Force As Boolean = False)
        ' Throttles label updates to at most one per second unless Force is set. For example, with
        ' a last update at 10:00:00.4, a call at 10:00:01.0 is skipped and one at 10:00:01.4 is
        ' shown. p_dtLastStatus starts at Date.MinValue, so the very first call always updates.
        If p_dtLastStatus.AddSeconds(1) <= Now Or Force = True Then
            lblStatus.Text = Message
            ' The conversion runs on the UI thread, so DoEvents is what lets the new text repaint
            ' mid-run. It can also dispatch clicks, which is why Convert disables the inputs
            ' first.
            Application.DoEvents()
            p_dtLastStatus = Now
        End If
    End Sub

    Public Sub SetFormState(ByVal Enabled As Boolean)
        ' These are the same controls whose values Convert and SaveSettings read, so disabling
        ' them freezes the inputs while a run is in progress.
        grpSource.Enabled = Enabled
        grpDest.Enabled = Enabled
        grpAreas.Enabled = Enabled
        linkSaveSettings.Enabled = Enabled
        btnConvert.Enabled = Enabled
    End Sub

    Public Sub SaveSettings()
        ' Each text box maps to one setting, and LoadSettings reads the same six back. A field
        ' added here needs a matching line there.
        My.Settings.SourceData = txtSrcData.Text
        My.Settings.SrcDatabase = txtSrcDatabase.Text
        My.Settings.DestServer = txtDestSql.Text
        My.Settings.DestDatabase = txtDestDatabase.Text
        My.Settings.LogFolder = txtLog.Text
        My.Settings.ImageFolder = txtSrcImages.Text

        My.Settings.Save()

        MessageBox.Show("Server settings were successfully saved", _
            "Settings Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub LoadSettings()
        txtSrcData.Text = My.Settings.SourceData
        txtSrcDatabase.Text = My.Settings.SrcDatabase
        txtDestSql.Text = My.Settings.DestServer
        txtDestDatabase.Text = My.Settings.DestDatabase
        txtLog.Text = My.Settings.LogFolder
        txtSrcImages.Text = My.Settings.ImageFolder
    End Sub

    Public Sub LoadDepartments()
        ' Reads department names from the destination server and database currently typed on the
        ' form, not from the saved settings.
        Dim oOleDbConnection As New OleDb.OleDbConnection()
        Dim oOleDbCommand As New OleDb.OleDbCommand()
        Dim oOleDbDataReader As OleDb.OleDbDataReader
        Dim Server As String = txtDestSql.Text
        Dim Database As String = txtDestDatabase.Text
        Dim ConnectionString As String = SQL_CONSTR
        Dim strSQL As String

        ' SQL_CONSTR is a template, and the [server] and [database] placeholders are swapped for
        ' the form values. For example, server "SQL1" and database "Land" fill both tokens.
        ConnectionString = ConnectionString.Replace("[server]", Server)
        ConnectionString = ConnectionString.Replace("[database]", Database)

        oOleDbConnection.ConnectionString = ConnectionString
        oOleDbConnection.Open()

        oOleDbCommand.Connection = oOleDbConnection

        strSQL = "SELECT DeptName FROM Departments ORDER BY DeptName"

        oOleDbCommand.CommandText = strSQL
        oOleDbDataReader = oOleDbCommand.ExecuteReader()

        cboDepartments.Items.Clear()
        ' The empty first entry gives the combo box a blank choice ahead of the sorted names.
        cboDepartments.Items.Add("")

        While oOleDbDataReader.Read()
            ' Appending "" turns a DBNull DeptName into an empty string instead of adding a DBNull
            ' item.
            cboDepartments.Items.Add(oOleDbDataReader("DeptName") & "")
        End While

        oOleDbDataReader.Close()
        oOleDbCommand.Dispose()
        oOleDbConnection.Close()
    End Sub

    Private Sub linkSaveSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSaveSettings.LinkClicked
        SaveSettings()
    End Sub

    Private Sub btnSrcBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSrcBrowse.Click
        If dlgFolder.ShowDialog() = DialogResult.OK Then
            txtSrcData.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub btnLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLog.Click
        If dlgFolder.ShowDialog() = DialogResult.OK Then
            txtLog.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub btnImageBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImageBrowse.Click
        If dlgFolder.ShowDialog() = DialogResult.OK Then
            txtSrcImages.Text = dlgFolder.SelectedPath
        End If
    End Sub

    ' Only the file's name is kept: ACE_CONSTR joins it to the source folder.
    Private Sub btnSrcFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSrcFile.Click
        If dlgFile.ShowDialog() = DialogResult.OK Then
            ' For example, choosing C:\Data\old.mdb stores only "old.mdb".
            txtSrcDatabase.Text = Path.GetFileName(dlgFile.FileName)
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadSettings()

        ' Departments are only queried when a destination database name has been saved, which
        ' avoids a connection attempt on a blank first run.
        If txtDestDatabase.Text <> "" Then
            LoadDepartments()
        End If

        ' A network-deployed (ClickOnce) copy reports its deployment version. Otherwise the
        ' assembly's product version is shown.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            lblVersion.Text = _
                "Version " & _
                System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.ToString
        Else
            lblVersion.Text = "Version " & Application.ProductVersion
        End If
    End Sub

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        Convert()

        ' "Done" appears only when Convert returns normally and mWarning is not set. If a step
        ' throws, the exception passes through here and no message is shown.
        If Not mWarning Then

            MessageBox.Show("Done")
        End If
    End Sub

    Public Sub Convert()
        Dim oOdbcConnection As New Odbc.OdbcConnection()
        Dim oOleDbConnection As New OleDb.OleDbConnection()
        Dim sConnectionString As String
        Dim oDestination As SqlConnection
        Dim SrcFolder As String = txtSrcData.Text
        Dim SrcDatabase As String = txtSrcDatabase.Text
        Dim Server As String = txtDestSql.Text
        Dim Database As String = txtDestDatabase.Text
        Dim LogFolder As String
        Dim ConnectionString As String
        Dim ConnectionClient As String
        Dim oSrcConnection As New OleDb.OleDbConnection

        ' Each source and destination connection string is filled in from a template: the ACE one
        ' from the source folder and file name, the text one from the folder alone, and the
        ' SqlClient one from server and database.
        sConnectionString = Replace(Replace(ACE_CONSTR, "[FilePath]", SrcFolder), "[Database]", SrcDatabase)
        oOdbcConnection.ConnectionString = Replace(TEXT_CONSTR, "[FilePath]", SrcFolder)
        ConnectionClient = Replace(Replace(SQLCLIENT_CONSTR, "[database]", Database), "[server]", Server)
        oDestination = New SqlConnection(ConnectionClient)
        LogFolder = txtLog.Text
        ConnectionString = Replace(Replace(SQL_CONSTR, "[database]", Database), "[server]", Server)

        ' The trailing backslash matters for the log path below. For example, a log folder of
        ' "C:\Logs" becomes "C:\Logs\log.txt".
        If Not SrcFolder.EndsWith("\") Then SrcFolder &= "\"
        If Not LogFolder.EndsWith("\") Then LogFolder &= "\"

        Me.Cursor = Cursors.WaitCursor
        ' The inputs are disabled for the whole run, so settings and Convert cannot be triggered
        ' again mid-run. They are re-enabled only at the end, also when a step fails.
        SetFormState(False)

        ' FileMode.Append creates log.txt if it is missing, and otherwise adds each run after the
        ' previous ones.
        mLogFile = New FileStream(LogFolder & "log.txt", FileMode.Append)
        mLogWriter = New StreamWriter(mLogFile)

        ' A failed step ends the run, and Finally still closes the log and the connections and
        ' gives the form back.
        Try
            WriteLogEntry("Begin conversion [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]")

            oOleDbConnection.ConnectionString = sConnectionString
            oOleDbConnection.Open()
            ' Both sources are opened up front, so a bad path fails the run before any step writes
            ' to the destination.
            oOdbcConnection.Open()

            oDestination.Open()

            ' DataController is pointed at the same server and database before any step runs,
            ' because the instrument steps store their rows through it.
            DataController.CreateConnectionString(Server, Database)

            ' Steps run in this fixed order. The instruments, documents, names, legals, parties
            ' and images steps read the OleDb file connection, while the subdivisions, party
            ' addresses, related docs and assessor numbers steps read the ODBC text connection.
            If chkInst.Checked Then
                WriteLogEntry("Converting instruments...")
                ConvertInstruments(oOleDbConnection, oDestination)
            End If

            If chkSubdiv.Checked Then
                WriteLogEntry("Converting subdivisions...")
                ConvertCitiesAndSubs(oOdbcConnection, oDestination)
            End If

            If chkDocs.Checked Then
                WriteLogEntry("Converting documents...")
                ConvertDocs(oOleDbConnection, oDestination)
            End If

            If chkCust.Checked Then
                WriteLogEntry("Converting names table...")
                ConvertNames(oOleDbConnection, oDestination)
            End If

            If chkLegal.Checked Then
                WriteLogEntry("Converting legals...")
                ConvertLegals(oOleDbConnection, oDestination)
            End If

            If chkNames.Checked Then
                WriteLogEntry("Converting parties...")
                ConvertParties(oOleDbConnection, oDestination)
            End If

            If chkPartyAddress.Checked Then
                WriteLogEntry("Converting party adresses...")
                ConvertPartyAddresses(oOdbcConnection, oDestination)
            End If

            If chkRelated.Checked Then
                WriteLogEntry("Converting related docs...")
                ConvertRelatedDocs(oOdbcConnection, oDestination)
            End If

            If chkParcel.Checked Then
                WriteLogEntry("Converting assessor numbers...")
                ConvertAssessorNumbers(oOdbcConnection, oDestination)
            End If

            If chkImages.Checked Then
                WriteLogEntry("Converting images...")
                ConvertImagesGarsatra(oOleDbConnection, oDestination)
            End If

            WriteLogEntry("End conversion [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]" & _
                Environment.NewLine & Environment.NewLine)

            ' Force bypasses the one-second throttle so the final message is always shown.
            UpdateStatus("Conversion complete!", True)
        Finally
            mLogWriter.Flush()
            mLogWriter.Close()

            Me.Cursor = Cursors.Default
            SetFormState(True)
            oOleDbConnection.Close()
            oOleDbConnection.Dispose()
            oOdbcConnection.Close()
            oOdbcConnection.Dispose()
            oDestination.Close()
            oDestination.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Works in three passes over the source. First, DOCTYPE rows become instruments. Second, each
    ''' distinct SEARCHGR description becomes an InstrumentGroups row. Third, each SEARCHGR row
    ''' becomes a link from its group to its instrument. Each later pass looks up IDs created by an
    ''' earlier one, so the order must stay.
    ''' </summary>
    Public Sub ConvertInstrumentsSqlCl(ByVal conSrc As OleDb.OleDbConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim cmdNew As SqlCommand = New SqlCommand
        Dim sql As String = "SELECT doc_type, [name] FROM dbo.DOCTYPE"
        Dim reader As OleDb.OleDbDataReader

        cmd.Connection = conSrc
        cmdNew.Connection = conDest

        cmd.CommandText = sql
        reader = cmd.ExecuteReader()
        While reader.Read()
            Dim InstrumentName As String = String.Empty
            Dim InstrumentCode As String = String.Empty
            Dim DirtyFieldDataList As New List(Of DirtyFieldData)
            Dim dfd As DirtyFieldData

            ' Rows with a null name are skipped entirely. A null doc_type still yields an
            ' instrument with an empty code.
            If Not IsDBNull(reader("name")) Then
                InstrumentName = Trim(reader("name")) & String.Empty

                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.String
                dfd.FieldName = "InstrumentName"
                dfd.SingleValue = InstrumentName
                DirtyFieldDataList.Add(dfd)

                If Not IsDBNull(reader("doc_type")) Then
                    InstrumentCode = Trim(reader("doc_type")) & String.Empty
                Else
                    InstrumentCode = String.Empty
                End If

                dfd = New DirtyFieldData
                dfd.DataType = ConvertedDataType.String
                dfd.FieldName = "InstrumentCode"
                dfd.SingleValue = InstrumentCode

                ' After Trim, a name of spaces becomes empty, and then the code entry is not given
                ' to the cleaner either.
                If Not String.IsNullOrEmpty(InstrumentName) Then
                    DirtyFieldDataList.Add(dfd)
                End If

                Dim Instrument As CleanedUpInstrument = InstrumentTextCleaner.Clean(DirtyFieldDataList)
                Dim instDomain As New Domain.Instrument() With {.Name = Instrument.InstName, .Code = Instrument.InstCode, .BookTypeID = Domain.InstrumentTypes.NONE, .Party1 = String.Empty, .Party2 = String.Empty}
                DataController.Instruments.StoreInstrument(instDomain)
            End If
        End While
        reader.Close()

        sql = "SELECT DISTINCT description FROM dbo.SEARCHGR"
        cmd.CommandText = sql
        reader = cmd.ExecuteReader()

        While reader.Read()
            Dim GroupInstName As String
            ' Appending "" turns a null description into an empty string, which the check below
            ' skips.
            GroupInstName = reader("description") & ""

            If Not String.IsNullOrEmpty(GroupInstName) Then

                sql = "INSERT INTO InstrumentGroups ([Name], [Description]) " & _
                    "VALUES ('" & SqlSafe(GroupInstName) & "', '" & _
                    SqlSafe(GroupInstName) & "')"
                cmdNew.CommandText = sql
                cmdNew.ExecuteNonQuery()
            End If

        End While
        reader.Close()

        sql = "SELECT * FROM dbo.SEARCHGR"
        cmd.CommandText = sql
        reader = cmd.ExecuteReader()

        While reader.Read()
            Dim GroupID As Integer
            Dim InstID As Integer
            Dim GroupInstName As String = String.Empty
            Dim dtDocType As String = String.Empty

            ' The link pass re-reads every SEARCHGR row, including duplicates of a description,
            ' and so can insert one link for each source row.
            GroupInstName = reader("description") & ""
            dtDocType = reader("doc_type") & ""
            GroupID = 0
            InstID = 0

            If Not String.IsNullOrEmpty(GroupInstName) Then
                sql = "SELECT ID FROM InstrumentGroups WHERE [Name] = '" & SqlSafe(GroupInstName) & "'"
                cmdNew.CommandText = sql
                ' ExecuteScalar returns Nothing when no group matches, and Val of "" gives 0.
                ' Likewise a row with an empty description is linked with GroupID 0.
                GroupID = Val(cmdNew.ExecuteScalar() & "")
            End If

            ' The instrument is found by its code in the destination, so this relies on the first
            ' pass having stored it there.
            InstID = GetInstIDByCode(conDest, dtDocType)

            sql = "INSERT INTO InstrumentGroupInstruments (InstrumentGroupID, InstrumentID) " & _
                "VALUES (" & GroupID & ", " & InstID & ")"
            cmdNew.CommandText = sql
            cmdNew.ExecuteNonQuery()
        End While
        reader.Close()

        cmd.Dispose()
        cmdNew.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one instrument for each none_TRANSACTION row. The name falls back from Description to
    ''' Print to TransactionCode, and the results are stored through DataController.
    ''' </summary>
    Public Sub ConvertInstruments(ByVal conSrc As OleDb.OleDbConnection, ByVal conDest As SqlClient.SqlConnection)
        Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim cmdNew As SqlCommand = New SqlCommand
        Dim da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
        Dim reader As OleDb.OleDbDataReader
        Dim dtDocs As DataTable = New DataTable
        Dim sql As String
        cmd.Connection = conSrc
        cmdNew.Connection = conDest

        ' Get all values from old Transaction data table
        sql = "SELECT * FROM [none_TRANSACTION]"
        cmd.CommandText = sql
        da.SelectCommand = cmd
        da.Fill(dtDocs)
        ' Rows are read through a separate reader on the same command, so the table filled above
        ' plays no part in the loop.
        reader = cmd.ExecuteReader()

        While reader.Read()
            Dim InstrumentName As String = String.Empty
            Dim InstrumentCode As String = String.Empty
            Dim DirtyFieldDataList As New List(Of DirtyFieldData)
            Dim dfd As DirtyFieldData

            If reader("Description") IsNot DBNull.Value Then
                InstrumentName = Trim(reader("Description")) & String.Empty
            End If

            Dim Print As String = String.Empty
            If Not IsDBNull(reader("Print")) Then
                Print = Trim(reader("Print"))
            End If

            ' For example, a null Description with a Print of "  DEED " gives the name "DEED". If
            ' both are empty and TransactionCode is "WD", the name becomes "WD" below.
            If String.IsNullOrEmpty(InstrumentName) Then
                InstrumentName = Print
            End If

            InstrumentCode = Trim(reader("TransactionCode")) & String.Empty
            dfd = New DirtyFieldData
            dfd.DataType = ConvertedDataType.String
            dfd.FieldName = "InstrumentCode"
            dfd.SingleValue = InstrumentCode
            ' The code entry is always given to the cleaner first. The name entry follows only
            ' when it is non-empty.
            DirtyFieldDataList.Add(dfd)

            If String.IsNullOrEmpty(InstrumentName) Then InstrumentName = InstrumentCode
            dfd = New DirtyFieldData
            dfd.DataType = ConvertedDataType.String
            dfd.FieldName = "InstrumentName"
            dfd.SingleValue = InstrumentName

            If Not String.IsNullOrEmpty(InstrumentName) Then
                DirtyFieldDataList.Add(dfd)
            End If

            Dim Instrument As CleanedUpInstrument = InstrumentTextCleaner.Clean(DirtyFieldDataList)
            ' If the cleaner returns an empty name, the cleaned code is used as the name, so each
            ' stored instrument has a name whenever its cleaned code is non-empty.
            Dim instDomain As New Domain.Instrument() With {.Name = If(String.IsNullOrEmpty(Instrument.InstName), Instrument.InstCode, Instrument.InstName), .Code = Instrument.InstCode, .BookTypeID = Domain.InstrumentTypes.NONE, .Party1 = String.Empty, .Party2 = String.Empty}
            DataController.Instruments.StoreInstrument(instDomain)
        End While

        reader.Close()
        cmd.Dispose()
        cmdNew.Dispose()
    End Sub
End Class
