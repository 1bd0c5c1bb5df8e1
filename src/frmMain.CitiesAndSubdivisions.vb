' Copies municipality and subdivision records from ODBC text-file sources into the SQL Server
' Cities and Subdivisions tables. Cities are loaded first, so the later subdivision pass can find
' each city's ID through GetCityID by municipality description. Both inserts run on the
' destination connection, which must already be open.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports Atalasoft.Imaging
Imports Atalasoft.Annotate


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' Get cities and subdivisions from the source system
    Public Sub ConvertCitiesAndSubs(ByVal conSrc As OdbcConnection, ByVal conDest As SqlConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New SqlCommand
        Dim da As New OdbcDataAdapter
        Dim dt As New DataTable
        Dim dr As OdbcDataReader
        Dim sSql As String
        Dim sName As String
        Dim sCode As String
        Dim sSubdivisionName As String
        Dim sCityCode As String
        Dim colSubs As New Collection

        Dim iCityID As Integer = 0


        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest


        ' The column is added only when missing, so the ALTER does not fail if the conversion runs
        ' again.
        sSql = "IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Cities' AND COLUMN_NAME = 'CityCode') ALTER TABLE Cities ADD CityCode varchar(10)"
        cmdDest.CommandText = sSql
        cmdDest.ExecuteNonQuery()

        sSql = "SELECT * FROM CCAXREP.txt"
        cmdSrc.CommandText = sSql
        dr = cmdSrc.ExecuteReader

        While dr.Read
            ' Concatenating with String.Empty turns a DBNull field into an empty string.
            sName = dr.Item("Municipality Description") & String.Empty
            sCityCode = dr.Item("Municipality Code") & String.Empty

            ' Rows with no description are skipped, even when a code is present.
            If Not (String.IsNullOrEmpty(sName)) Then
                sSql = "INSERT INTO Cities ([CityName], [CityCode]) VALUES ('" & SqlSafe(sName) & "', '" & SqlSafe(sCityCode) & "')"
                cmdDest.CommandText = sSql
                cmdDest.ExecuteNonQuery()
            End If
        End While
        dr.Close()

        ' Now do Subdivisions
        sSql = "SELECT * FROM CCAYREP.txt"
        cmdSrc.CommandText = sSql
        dr = cmdSrc.ExecuteReader

        While dr.Read
            sName = dr.Item("MunicipalityDescription") & ""
            ' ToString turns a null code into "", which is then replaced by "UNKNOWN".
            sCode = dr.Item("SubdivisionCode").ToString()
            sSubdivisionName = dr.Item("SubdivisionDescription") & ""
            ' Names longer than 70 characters keep only their first 70, and the log records the
            ' shortened name.
            If sSubdivisionName.Length > 70 Then
                sSubdivisionName = sSubdivisionName.Substring(0, 70)
                WriteLogEntry("Truncating subdivision " & sSubdivisionName)
            End If
            ' The city is matched by description, not by code, so names must match those inserted
            ' above.
            iCityID = GetCityID(conDest, sName)

            If sCode = "" Then sCode = "UNKNOWN"
            UpdateStatus("Converting Subdivisions " & sSubdivisionName, False)
            sSql = "INSERT INTO Subdivisions ([CityID], [SubCode], [SubdivisionName]) VALUES (" & iCityID & ", '" & SqlSafe(sCode) & "', '" & SqlSafe(sSubdivisionName) & "')"
            cmdDest.CommandText = sSql
            ' Any insert failure is swallowed without logging, and that row is silently dropped.
            Try
                cmdDest.ExecuteNonQuery()
            Catch ex As Exception
                'sometimes subdivision numbers seem to repeat
            End Try

        End While
        dr.Close()

        cmdDest.Dispose()
        cmdSrc.Dispose()


    End Sub

End Class
