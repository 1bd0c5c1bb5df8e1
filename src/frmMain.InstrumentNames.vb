' Converts instrument name rows from the OleDb source table none_INST_Names into the context of
' the selected department in the SQL Server destination. The department chosen in cboDepartments
' is resolved to an ID once, and that ID is then used for every source row to look up a document
' ID by fee number. Each row's name fields are reset before they are read, and both commands share
' their connections with the caller, who keeps them open.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic
Imports ConversionStorage.Domain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub ConvertInstrumentNames(ByVal conSrc As OleDbConnection, ByVal conDest As SqlConnection)

        Dim cmdSrc As New OleDbCommand
        Dim cmdDest As New SqlCommand
        Dim daInstDetails As New OleDbDataAdapter
        Dim readerSrc As OleDbDataReader
        Dim tbl_InstNames As System.Data.DataTable = New DataTable()
        Dim ptylist As System.Collections.Generic.List(Of Party) = New List(Of Party)
        Dim lstParties As System.Collections.Generic.List(Of Party) = New List(Of Party)

        Dim dept As String
        Dim deptId As Integer
        Dim sSQL As String

        With cmdSrc
            .Connection = conSrc
        End With

        With cmdDest
            .Connection = conDest
        End With


        ' Cleared at the start so that mWarning reflects only this run; it is set back to True
        ' only when no department is selected.
        mWarning = False
        Dim feeNum As String
        Dim docID As Integer

        Dim name1 As String
        Dim name2 As String
        Dim name3 As String
        Dim nameOb1 As String
        Dim nameOb2 As String
        Dim nameOb3 As String
        Dim nameSex1 As String
        Dim nameSex2 As String
        Dim nameSex3 As String
        Dim nameBirth1 As String
        Dim nameBirth2 As String
        Dim nameBirth3 As String
        Dim nameDeath1 As String
        Dim nameDeath2 As String
        Dim nameDeath3 As String
        Dim nameType1ID As Integer
        Dim nameType2ID As Integer
        Dim nameType3ID As Integer

        ' An empty selection stops the conversion before any source query runs, so nothing is
        ' read.
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Return
        End If

        dept = cboDepartments.Text

        ' Resolved once outside the loop, because every row uses the same department ID in
        ' GetDocID.
        deptId = GetDepartmentID(conDest, dept)

        sSQL = "SELECT * FROM none_INST_Names"
        With cmdSrc
            .CommandText = sSQL
        End With
        ' The reader holds conSrc until it is closed after the loop, so cmdSrc cannot run another
        ' query in the meantime.
        readerSrc = cmdSrc.ExecuteReader()
        While readerSrc.Read() = True

            'gets values from the conDest database
            feeNum = Trim(readerSrc("FeeNum"))
            docID = GetDocID(conDest, feeNum, deptId)

            'holds the nameType_ID of the instrument name  map to tbl_name_Type
            nameType1ID = 0
            ' These are reset on each row so that a null Name1 leaves 0 and empty strings instead
            ' of values from the previous row.
            nameType2ID = 0
            nameType3ID = 0

            name1 = String.Empty
            name2 = String.Empty
            name3 = String.Empty
            nameOb1 = String.Empty
            nameOb2 = String.Empty
            nameOb3 = String.Empty
            nameSex1 = String.Empty
            nameSex2 = String.Empty
            nameSex3 = String.Empty
            nameBirth1 = String.Empty
            nameBirth2 = String.Empty
            nameBirth3 = String.Empty
            nameDeath1 = String.Empty
            nameDeath2 = String.Empty
            nameDeath3 = String.Empty

            If IsDBNull(readerSrc("Name1")) = False Then
                name1 = Trim(readerSrc("Name1"))
                ' Appending "" turns a DBNull into an empty string, and Val("") returns 0; for
                ' example, "3" gives 3 and a null gives 0.
                nameType1ID = Val(readerSrc("NameType1") & "")
            End If

        End While

        ' The reader is closed before the commands are disposed, which frees conSrc for later use
        ' by the caller.
        readerSrc.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

End Class
