Imports System.Data.OleDb

Namespace ZENRATOR

''' <summary>
''' Redaction data for the images being split; Garsatra hands it the source connection.
''' </summary>
Public Class ImageRedactions

    Public Property Connection As OleDbConnection

End Class

End Namespace
