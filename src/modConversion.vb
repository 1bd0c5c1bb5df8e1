Imports System.Data.SqlClient

''' <summary>
''' Connection string templates and the lookups the conversion steps run against the destination
''' database. Every lookup returns 0 when no row matches.
''' </summary>
Public Module modConversion

    ' [server] and [database] are replaced with the destination typed on the form.
    Public Const SQL_CONSTR As String = "Provider=SQLOLEDB;Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;"
    Public Const SQLCLIENT_CONSTR As String = "Data Source=[server];Initial Catalog=[database];Integrated Security=True;"
    ' [FilePath] is the source folder before Convert adds its trailing backslash, so the
    ' separator is part of the template.
    Public Const ACE_CONSTR As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=[FilePath]\[Database];"
    ' The text exports in the source folder are read as tables, one file a table.
    Public Const TEXT_CONSTR As String = "Driver={Microsoft Access Text Driver (*.txt, *.csv)};Dbq=[FilePath];Extensions=asc,csv,tab,txt;"

    ''' <summary>
    ''' Doubles single quotes so the text can sit inside a quoted SQL literal.
    ''' </summary>
    Public Function SqlSafe(ByVal text As String) As String
        Return (text & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs a query whose parameters are @p0, @p1 and so on, and returns the first column of the
    ''' first row, or Nothing when there is none.
    ''' </summary>
    Private Function Lookup(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cmd As New SqlCommand(sql, con)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' The lookup's result as an Integer, or 0 when there is none.
    ''' </summary>
    Private Function LookupID(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Return CInt(Val(Lookup(con, sql, values) & ""))
    End Function

    Public Function GetDepartmentID(ByVal con As SqlConnection, ByVal name As String) As Integer
        Return LookupID(con, "SELECT DepartmentID FROM Departments WHERE DeptName = @p0", name)
    End Function

    Public Function GetDocID(ByVal con As SqlConnection, ByVal docNumber As String) As Integer
        Return LookupID(con, "SELECT DocID FROM Documents WHERE DocNumber = @p0", docNumber)
    End Function

    Public Function GetDocID(ByVal con As SqlConnection, ByVal docNumber As String, ByVal deptID As Integer) As Integer
        Return LookupID(con, "SELECT DocID FROM Documents WHERE DocNumber = @p0 AND DepartmentID = @p1", docNumber, deptID)
    End Function

    ''' <summary>
    ''' Matches the document whose RecordDateTime falls on the day of dateFiled.
    ''' </summary>
    Public Function GetDocID(ByVal con As SqlConnection, ByVal docNumber As String, ByVal dateFiled As Date) As Integer
        Return LookupID(con, "SELECT DocID FROM Documents WHERE DocNumber = @p0 AND CAST(RecordDateTime AS date) = CAST(@p1 AS date)", docNumber, dateFiled)
    End Function

    Public Function GetInstIDByCode(ByVal con As SqlConnection, ByVal code As String) As Integer
        Return LookupID(con, "SELECT InstrumentID FROM Instruments WHERE Code = @p0", code)
    End Function

    Public Function GetUserID(ByVal con As SqlConnection, ByVal userName As String) As Integer
        Return LookupID(con, "SELECT UserID FROM Users WHERE UserName = @p0", userName)
    End Function

    Public Function GetReceiptCount(ByVal con As SqlConnection) As Integer
        Return LookupID(con, "SELECT COUNT(*) FROM Receipts")
    End Function

    Public Function GetMachineName() As String
        Return Environment.MachineName
    End Function

    Public Function GetCityID(ByVal con As SqlConnection, ByVal cityName As String) As Integer
        Return LookupID(con, "SELECT CityID FROM Cities WHERE CityName = @p0", cityName)
    End Function

    ''' <summary>
    ''' The document's grantee (PartyType 2) at the given SortOrder.
    ''' </summary>
    Public Function GetPartyID(ByVal con As SqlConnection, ByVal docID As Integer, ByVal sortOrder As Integer) As Integer
        Return LookupID(con, "SELECT PartyID FROM Parties WHERE DocumentID = @p0 AND PartyType = 2 AND SortOrder = @p1", docID, sortOrder)
    End Function

    Public Function GetEndReasonID(ByVal con As SqlConnection, ByVal reason As String) As Integer
        Return LookupID(con, "SELECT EndReasonID FROM MarriageEndReasons WHERE Reason = @p0", reason)
    End Function

    Public Function GetRaceID(ByVal con As SqlConnection, ByVal race As String) As Integer
        Return LookupID(con, "SELECT RaceID FROM MarriageRaces WHERE Race = @p0", race)
    End Function

    Public Function GetStateID(ByVal con As SqlConnection, ByVal state As String) As Integer
        Return LookupID(con, "SELECT StateID FROM States WHERE StateName = @p0", state)
    End Function

    ''' <summary>
    ''' The document's RecordDateTime, or Nothing when the document is not found.
    ''' </summary>
    Public Function GetRecordDate(ByVal con As SqlConnection, ByVal docID As Integer) As Date
        Dim value As Object = Lookup(con, "SELECT RecordDateTime FROM Documents WHERE DocID = @p0", docID)
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Return CDate(value)
    End Function

End Module
