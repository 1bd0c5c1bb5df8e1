<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpSource = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSrcData = New System.Windows.Forms.TextBox()
        Me.btnSrcBrowse = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSrcDatabase = New System.Windows.Forms.TextBox()
        Me.btnSrcFile = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.btnImageBrowse = New System.Windows.Forms.Button()
        Me.grpDest = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtDestSql = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.grpAreas = New System.Windows.Forms.GroupBox()
        Me.chkInst = New System.Windows.Forms.CheckBox()
        Me.chkSubdiv = New System.Windows.Forms.CheckBox()
        Me.chkDocs = New System.Windows.Forms.CheckBox()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.chkLegal = New System.Windows.Forms.CheckBox()
        Me.chkNames = New System.Windows.Forms.CheckBox()
        Me.chkPartyAddress = New System.Windows.Forms.CheckBox()
        Me.chkRelated = New System.Windows.Forms.CheckBox()
        Me.chkParcel = New System.Windows.Forms.CheckBox()
        Me.chkImages = New System.Windows.Forms.CheckBox()
        Me.chkSearch = New System.Windows.Forms.CheckBox()
        Me.gbImageOptions = New System.Windows.Forms.GroupBox()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radCopy = New System.Windows.Forms.RadioButton()
        Me.linkSaveSettings = New System.Windows.Forms.LinkLabel()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.dlgFile = New System.Windows.Forms.OpenFileDialog()
        Me.grpSource.SuspendLayout()
        Me.grpDest.SuspendLayout()
        Me.grpAreas.SuspendLayout()
        Me.gbImageOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSource
        '
        Me.grpSource.Controls.Add(Me.Label1)
        Me.grpSource.Controls.Add(Me.txtSrcData)
        Me.grpSource.Controls.Add(Me.btnSrcBrowse)
        Me.grpSource.Controls.Add(Me.Label7)
        Me.grpSource.Controls.Add(Me.txtSrcDatabase)
        Me.grpSource.Controls.Add(Me.btnSrcFile)
        Me.grpSource.Controls.Add(Me.Label6)
        Me.grpSource.Controls.Add(Me.txtSrcImages)
        Me.grpSource.Controls.Add(Me.btnImageBrowse)
        Me.grpSource.Location = New System.Drawing.Point(12, 12)
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Size = New System.Drawing.Size(536, 110)
        Me.grpSource.Text = "Source"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.Text = "Data folder:"
        '
        'txtSrcData
        '
        Me.txtSrcData.Location = New System.Drawing.Point(110, 22)
        Me.txtSrcData.Name = "txtSrcData"
        Me.txtSrcData.Size = New System.Drawing.Size(380, 20)
        '
        'btnSrcBrowse
        '
        Me.btnSrcBrowse.Location = New System.Drawing.Point(496, 20)
        Me.btnSrcBrowse.Name = "btnSrcBrowse"
        Me.btnSrcBrowse.Size = New System.Drawing.Size(30, 23)
        Me.btnSrcBrowse.Text = "..."
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 53)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.Text = "Database file:"
        '
        'txtSrcDatabase
        '
        Me.txtSrcDatabase.Location = New System.Drawing.Point(110, 50)
        Me.txtSrcDatabase.Name = "txtSrcDatabase"
        Me.txtSrcDatabase.Size = New System.Drawing.Size(380, 20)
        '
        'btnSrcFile
        '
        Me.btnSrcFile.Location = New System.Drawing.Point(496, 48)
        Me.btnSrcFile.Name = "btnSrcFile"
        Me.btnSrcFile.Size = New System.Drawing.Size(30, 23)
        Me.btnSrcFile.Text = "..."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 81)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(90, 13)
        Me.Label6.Text = "Image folder:"
        '
        'txtSrcImages
        '
        Me.txtSrcImages.Location = New System.Drawing.Point(110, 78)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Size = New System.Drawing.Size(380, 20)
        '
        'btnImageBrowse
        '
        Me.btnImageBrowse.Location = New System.Drawing.Point(496, 76)
        Me.btnImageBrowse.Name = "btnImageBrowse"
        Me.btnImageBrowse.Size = New System.Drawing.Size(30, 23)
        Me.btnImageBrowse.Text = "..."
        '
        'grpDest
        '
        Me.grpDest.Controls.Add(Me.Label2)
        Me.grpDest.Controls.Add(Me.txtDestSql)
        Me.grpDest.Controls.Add(Me.Label3)
        Me.grpDest.Controls.Add(Me.txtDestDatabase)
        Me.grpDest.Controls.Add(Me.Label4)
        Me.grpDest.Controls.Add(Me.cboDepartments)
        Me.grpDest.Controls.Add(Me.Label5)
        Me.grpDest.Controls.Add(Me.txtLog)
        Me.grpDest.Controls.Add(Me.btnLog)
        Me.grpDest.Location = New System.Drawing.Point(12, 128)
        Me.grpDest.Name = "grpDest"
        Me.grpDest.Size = New System.Drawing.Size(536, 138)
        Me.grpDest.Text = "Destination"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 13)
        Me.Label2.Text = "SQL server:"
        '
        'txtDestSql
        '
        Me.txtDestSql.Location = New System.Drawing.Point(110, 22)
        Me.txtDestSql.Name = "txtDestSql"
        Me.txtDestSql.Size = New System.Drawing.Size(380, 20)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(90, 13)
        Me.Label3.Text = "Database:"
        '
        'txtDestDatabase
        '
        Me.txtDestDatabase.Location = New System.Drawing.Point(110, 50)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Size = New System.Drawing.Size(380, 20)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 81)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 13)
        Me.Label4.Text = "Department:"
        '
        'cboDepartments
        '
        Me.cboDepartments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDepartments.FormattingEnabled = True
        Me.cboDepartments.Location = New System.Drawing.Point(110, 78)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.Size = New System.Drawing.Size(380, 21)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 109)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 13)
        Me.Label5.Text = "Log folder:"
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(110, 106)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(380, 20)
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(496, 104)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(30, 23)
        Me.btnLog.Text = "..."
        '
        'grpAreas
        '
        Me.grpAreas.Controls.Add(Me.chkInst)
        Me.grpAreas.Controls.Add(Me.chkSubdiv)
        Me.grpAreas.Controls.Add(Me.chkDocs)
        Me.grpAreas.Controls.Add(Me.chkCust)
        Me.grpAreas.Controls.Add(Me.chkLegal)
        Me.grpAreas.Controls.Add(Me.chkNames)
        Me.grpAreas.Controls.Add(Me.chkPartyAddress)
        Me.grpAreas.Controls.Add(Me.chkRelated)
        Me.grpAreas.Controls.Add(Me.chkParcel)
        Me.grpAreas.Controls.Add(Me.chkImages)
        Me.grpAreas.Controls.Add(Me.chkSearch)
        Me.grpAreas.Controls.Add(Me.gbImageOptions)
        Me.grpAreas.Location = New System.Drawing.Point(12, 272)
        Me.grpAreas.Name = "grpAreas"
        Me.grpAreas.Size = New System.Drawing.Size(536, 124)
        Me.grpAreas.Text = "Areas to convert"
        '
        'chkInst
        '
        Me.chkInst.AutoSize = True
        Me.chkInst.UseVisualStyleBackColor = True
        Me.chkInst.Location = New System.Drawing.Point(12, 22)
        Me.chkInst.Name = "chkInst"
        Me.chkInst.Size = New System.Drawing.Size(125, 17)
        Me.chkInst.Text = "Instruments"
        '
        'chkSubdiv
        '
        Me.chkSubdiv.AutoSize = True
        Me.chkSubdiv.UseVisualStyleBackColor = True
        Me.chkSubdiv.Location = New System.Drawing.Point(12, 46)
        Me.chkSubdiv.Name = "chkSubdiv"
        Me.chkSubdiv.Size = New System.Drawing.Size(125, 17)
        Me.chkSubdiv.Text = "Subdivisions"
        '
        'chkDocs
        '
        Me.chkDocs.AutoSize = True
        Me.chkDocs.UseVisualStyleBackColor = True
        Me.chkDocs.Location = New System.Drawing.Point(12, 70)
        Me.chkDocs.Name = "chkDocs"
        Me.chkDocs.Size = New System.Drawing.Size(125, 17)
        Me.chkDocs.Text = "Documents"
        '
        'chkCust
        '
        Me.chkCust.AutoSize = True
        Me.chkCust.UseVisualStyleBackColor = True
        Me.chkCust.Location = New System.Drawing.Point(12, 94)
        Me.chkCust.Name = "chkCust"
        Me.chkCust.Size = New System.Drawing.Size(125, 17)
        Me.chkCust.Text = "Names"
        '
        'chkLegal
        '
        Me.chkLegal.AutoSize = True
        Me.chkLegal.UseVisualStyleBackColor = True
        Me.chkLegal.Location = New System.Drawing.Point(142, 22)
        Me.chkLegal.Name = "chkLegal"
        Me.chkLegal.Size = New System.Drawing.Size(125, 17)
        Me.chkLegal.Text = "Legals"
        '
        'chkNames
        '
        Me.chkNames.AutoSize = True
        Me.chkNames.UseVisualStyleBackColor = True
        Me.chkNames.Location = New System.Drawing.Point(142, 46)
        Me.chkNames.Name = "chkNames"
        Me.chkNames.Size = New System.Drawing.Size(125, 17)
        Me.chkNames.Text = "Parties"
        '
        'chkPartyAddress
        '
        Me.chkPartyAddress.AutoSize = True
        Me.chkPartyAddress.UseVisualStyleBackColor = True
        Me.chkPartyAddress.Location = New System.Drawing.Point(142, 70)
        Me.chkPartyAddress.Name = "chkPartyAddress"
        Me.chkPartyAddress.Size = New System.Drawing.Size(125, 17)
        Me.chkPartyAddress.Text = "Party addresses"
        '
        'chkRelated
        '
        Me.chkRelated.AutoSize = True
        Me.chkRelated.UseVisualStyleBackColor = True
        Me.chkRelated.Location = New System.Drawing.Point(142, 94)
        Me.chkRelated.Name = "chkRelated"
        Me.chkRelated.Size = New System.Drawing.Size(125, 17)
        Me.chkRelated.Text = "Related documents"
        '
        'chkParcel
        '
        Me.chkParcel.AutoSize = True
        Me.chkParcel.UseVisualStyleBackColor = True
        Me.chkParcel.Location = New System.Drawing.Point(272, 22)
        Me.chkParcel.Name = "chkParcel"
        Me.chkParcel.Size = New System.Drawing.Size(125, 17)
        Me.chkParcel.Text = "Assessor numbers"
        '
        'chkImages
        '
        Me.chkImages.AutoSize = True
        Me.chkImages.UseVisualStyleBackColor = True
        Me.chkImages.Location = New System.Drawing.Point(272, 46)
        Me.chkImages.Name = "chkImages"
        Me.chkImages.Size = New System.Drawing.Size(125, 17)
        Me.chkImages.Text = "Images"
        '
        'chkSearch
        '
        Me.chkSearch.AutoSize = True
        Me.chkSearch.UseVisualStyleBackColor = True
        Me.chkSearch.Location = New System.Drawing.Point(272, 70)
        Me.chkSearch.Name = "chkSearch"
        Me.chkSearch.Size = New System.Drawing.Size(125, 17)
        Me.chkSearch.Text = "Search"
        '
        'gbImageOptions
        '
        Me.gbImageOptions.Controls.Add(Me.radMove)
        Me.gbImageOptions.Controls.Add(Me.radCopySkip)
        Me.gbImageOptions.Controls.Add(Me.radCopy)
        Me.gbImageOptions.Location = New System.Drawing.Point(392, 14)
        Me.gbImageOptions.Name = "gbImageOptions"
        Me.gbImageOptions.Size = New System.Drawing.Size(136, 96)
        Me.gbImageOptions.Text = "Images"
        '
        'radMove
        '
        Me.radMove.AutoSize = True
        Me.radMove.UseVisualStyleBackColor = True
        Me.radMove.Location = New System.Drawing.Point(8, 20)
        Me.radMove.Name = "radMove"
        Me.radMove.Size = New System.Drawing.Size(122, 17)
        Me.radMove.Text = "Move"
        '
        'radCopySkip
        '
        Me.radCopySkip.AutoSize = True
        Me.radCopySkip.Checked = True
        Me.radCopySkip.UseVisualStyleBackColor = True
        Me.radCopySkip.Location = New System.Drawing.Point(8, 44)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Size = New System.Drawing.Size(122, 17)
        Me.radCopySkip.Text = "Copy, skip"
        '
        'radCopy
        '
        Me.radCopy.AutoSize = True
        Me.radCopy.UseVisualStyleBackColor = True
        Me.radCopy.Location = New System.Drawing.Point(8, 68)
        Me.radCopy.Name = "radCopy"
        Me.radCopy.Size = New System.Drawing.Size(122, 17)
        Me.radCopy.Text = "Copy, overwrite"
        '
        'linkSaveSettings
        '
        Me.linkSaveSettings.AutoSize = True
        Me.linkSaveSettings.Location = New System.Drawing.Point(12, 408)
        Me.linkSaveSettings.Name = "linkSaveSettings"
        Me.linkSaveSettings.Size = New System.Drawing.Size(80, 13)
        Me.linkSaveSettings.Text = "Save settings"
        '
        'btnConvert
        '
        Me.btnConvert.UseVisualStyleBackColor = True
        Me.btnConvert.Location = New System.Drawing.Point(473, 403)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(75, 23)
        Me.btnConvert.Text = "Convert"
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 436)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(536, 13)
        Me.lblStatus.Text = ""
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(12, 456)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(536, 13)
        Me.lblVersion.Text = ""
        '
        'dlgFile
        '
        Me.dlgFile.Filter = "Access databases (*.mdb;*.accdb)|*.mdb;*.accdb"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 478)
        Me.Controls.Add(Me.grpSource)
        Me.Controls.Add(Me.grpDest)
        Me.Controls.Add(Me.grpAreas)
        Me.Controls.Add(Me.linkSaveSettings)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblVersion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "IxneVan"
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpDest.ResumeLayout(False)
        Me.grpDest.PerformLayout()
        Me.grpAreas.ResumeLayout(False)
        Me.grpAreas.PerformLayout()
        Me.gbImageOptions.ResumeLayout(False)
        Me.gbImageOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents grpDest As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents btnLog As System.Windows.Forms.Button
End Class
