Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.SqlClient
Imports System.Reflection

Namespace Global.ConversionStorage

    ''' <summary>
    ''' Writes the Domain records to the destination database, one INSERT per record over its own
    ''' SqlClient connection. CreateConnectionString must be called before any store.
    ''' </summary>
    Public Class DataController

        ''' <summary>
        ''' Shared by every store, since each one writes through Insert. Insert builds a new
        ''' SqlConnection from it on every call, so calling CreateConnectionString again redirects
        ''' all later stores at once.
        ''' </summary>
        Private Shared mConnectionString As String

        ''' <summary>
        ''' The stores are built once with the class and hold no state of their own, so callers
        ''' reach them from anywhere, for example as DataController.Receipt.StoreReceipt.
        ''' </summary>
        Public Shared ReadOnly Instruments As New InstrumentStore
        Public Shared ReadOnly Receipt As New ReceiptStore
        Public Shared ReadOnly Documents As New DocumentStore
        Public Shared ReadOnly EventLogProvider As New EventLogStore
        Public Shared ReadOnly DocumentInstruments As New DocumentInstrumentStore
        Public Shared ReadOnly ReceiptItem As New ReceiptItemStore
        Public Shared ReadOnly Transaction As New TransactionStore
        Public Shared ReadOnly Legals As New LegalStore
        Public Shared ReadOnly Parties As New PartyStore
        Public Shared ReadOnly MarriageLicense As New MarriageLicenseStore
        Public Shared ReadOnly MarriageParty As New MarriagePartyStore
        Public Shared ReadOnly Images As New ImageStore

        Public Shared Sub CreateConnectionString(ByVal server As String, ByVal database As String)
            ' The server placeholder is filled first, then the database one. VB's Replace fills
            ' every occurrence and by default matches case exactly, so only the spellings [server]
            ' and [database] are filled.
            mConnectionString = Replace(Replace(IxneVan.SQLCLIENT_CONSTR, "[server]", server), "[database]", database)
        End Sub

        ''' <summary>
        ''' Inserts each record into the table, one column a property (named by its Column
        ''' attribute, if any) with Nothing written as NULL, then the fixed values given as column
        ''' name and value pairs.
        ''' </summary>
        Friend Shared Sub Insert(ByVal table As String, ByVal records As IEnumerable, ByVal ParamArray fixedValues() As Object)
            ' One connection serves the whole batch and is opened before the loop, while each
            ' record gets its own command. No transaction wraps the batch, so if the third of five
            ' inserts throws, the first two rows stay and Using still closes the connection.
            Using con As New SqlConnection(mConnectionString)
                con.Open()
                ' records is a plain IEnumerable, so both a one-element array and a List(Of T)
                ' fit. An empty list opens the connection and sends no command.
                For Each record As Object In records
                    Using cmd As New SqlCommand()
                        cmd.Connection = con
                        Dim columns As New List(Of String)
                        ' Every public property becomes a column, so adding a property to a Domain
                        ' class adds a column to its INSERT. The column name and its parameter are
                        ' added in the same pass, which keeps them paired whatever order
                        ' GetProperties returns.
                        For Each prop As PropertyInfo In record.GetType().GetProperties()
                            Dim column As ColumnAttribute = prop.GetCustomAttribute(Of ColumnAttribute)()
                            ' The Column attribute's name wins over the property name, so
                            ' Document.DocNum is written to [DocNumber].
                            columns.Add("[" & If(column Is Nothing, prop.Name, column.Name) & "]")
                            ' The parameter number is the count before adding, so the first is
                            ' @p0. A property returning Nothing, including a Nullable date with no
                            ' value, is sent as DBNull and stored as NULL. An Integer 0 or an
                            ' empty string is sent as it is.
                            cmd.Parameters.AddWithValue("@p" & cmd.Parameters.Count, If(prop.GetValue(record), DBNull.Value))
                        Next
                        ' fixedValues is read in pairs, with a column name at each even index and
                        ' its value after it, so ("IsPrimary", True) adds [IsPrimary] with True.
                        ' An odd count throws IndexOutOfRangeException when the last name has no
                        ' value.
                        For i As Integer = 0 To fixedValues.Length - 1 Step 2
                            columns.Add("[" & fixedValues(i) & "]")
                            cmd.Parameters.AddWithValue("@p" & cmd.Parameters.Count, fixedValues(i + 1))
                        Next
                        ' The VALUES list is read back from the parameters in the order they were
                        ' added, so it lines up with columns. An Instrument has five properties
                        ' and three fixed pairs, which gives @p0 through @p7.
                        Dim names As String = String.Join(", ", cmd.Parameters.Cast(Of SqlParameter)().Select(Function(p) p.ParameterName))
                        cmd.CommandText = "INSERT INTO [" & table & "] (" & String.Join(", ", columns) & ") VALUES (" & names & ")"
                        ' No identity value comes back, so ConvertDocs reads each new ID
                        ' afterwards with IDENT_CURRENT.
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End Sub

    End Class

    Public Class InstrumentStore
        ''' <summary>
        ''' A converted instrument gets the flags of the IMAGE ONLY instrument that Convert inserts.
        ''' </summary>
        Public Sub StoreInstrument(ByVal instrument As Domain.Instrument)
            ' The three pairs follow the five Instrument properties, giving eight columns.
            ' BookTypeID is an enum, which AddWithValue sends as its underlying integer.
            DataController.Insert("Instruments", {instrument}, "IsDocumentType", 1, "Active", 1, "CanRelease", 0)
        End Sub
    End Class

    Public Class ReceiptStore
        Public Sub StoreReceipt(ByVal receipt As Domain.Receipt)
            DataController.Insert("Receipts", {receipt})
        End Sub
    End Class

    Public Class DocumentStore
        Public Sub StoreDocument(ByVal document As Domain.Document)
            DataController.Insert("Documents", {document})
        End Sub
    End Class

    Public Class EventLogStore
        Public Sub StoreEventLogs(ByVal eventLogs As List(Of Domain.EventLog))
            ' Each entry becomes its own INSERT over the one connection. ConvertDocs passes a
            ' Converted and a Created entry for each document.
            DataController.Insert("EventLog", eventLogs)
        End Sub
    End Class

    Public Class DocumentInstrumentStore
        ''' <summary>
        ''' A converted document has this one instrument, so it is the primary one.
        ''' </summary>
        Public Sub StoreDocumentInstrument(ByVal documentInstrument As Domain.DocumentInstrument)
            DataController.Insert("DocInstruments", {documentInstrument}, "IsPrimary", True)
        End Sub
    End Class

    Public Class ReceiptItemStore
        Public Sub StoreReceiptItems(ByVal receiptItems As List(Of Domain.ReceiptItem))
            DataController.Insert("ReceiptItems", receiptItems)
        End Sub
    End Class

    Public Class TransactionStore
        Public Sub StoreTransactions(ByVal transactions As List(Of Domain.Transaction))
            DataController.Insert("Transactions", transactions)
        End Sub
    End Class

    Public Class LegalStore
        Public Sub StoreLegal(ByVal legal As Domain.Legal)
            DataController.Insert("Legals", {legal})
        End Sub

        Public Sub StoreLegals(ByVal legals As List(Of Domain.Legal))
            DataController.Insert("Legals", legals)
        End Sub
    End Class

    Public Class PartyStore
        Public Sub StoreParty(ByVal party As Domain.Party)
            DataController.Insert("Parties", {party})
        End Sub

        Public Sub StoreParties(ByVal parties As List(Of Domain.Party))
            DataController.Insert("Parties", parties)
        End Sub
    End Class

    Public Class MarriageLicenseStore
        Public Sub StoreLicenses(ByVal licenses As List(Of Domain.MarriageLicense))
            DataController.Insert("MarriageLicenses", licenses)
        End Sub
    End Class

    Public Class MarriagePartyStore
        Public Sub StoreMarriageParties(ByVal marriageParties As List(Of Domain.MarriageParty))
            DataController.Insert("MarriageParties", marriageParties)
        End Sub
    End Class

    Public Class ImageStore
        Public Sub StoreImage(ByVal image As Domain.Image)
            DataController.Insert("Images", {image})
        End Sub
    End Class

End Namespace
