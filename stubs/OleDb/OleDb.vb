' Stand-in for System.Data.OleDb (Jet), which Mono does not implement. Only the members that myDB
' calls; the .mdb file is an SQLite file and the work is handed on to Mono.Data.Sqlite.
Imports Mono.Data.Sqlite

''' <summary>
''' Öffnet die Datei aus "Data Source=" der Verbindungszeichenfolge; eine fehlende Datei ist ein
''' Fehler wie bei Jet.
''' </summary>
Public Class OleDbConnection
    Implements IDisposable
    Public Property ConnectionString As String = ""
    Friend Verbindung As SqliteConnection

    Public Sub Open()
        Dim Datei As String = ConnectionString.Substring(ConnectionString.IndexOf("Data Source=") + 12).Replace("\"c, "/"c)
        If Not IO.File.Exists(Datei) Then Throw New IO.FileNotFoundException("Datenbank nicht gefunden: " & Datei, Datei)
        Verbindung = New SqliteConnection("Data Source=" & Datei)
        Verbindung.Open()
    End Sub

    Public Sub Close()
        If Verbindung IsNot Nothing Then Verbindung.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Verbindung IsNot Nothing Then Verbindung.Dispose()
    End Sub
End Class

Public Class OleDbCommand
    Public Property Connection As OleDbConnection
    Public Property CommandText As String

    Friend Function SqliteBefehl() As SqliteCommand
        Return New SqliteCommand(CommandText, Connection.Verbindung)
    End Function

    Public Function ExecuteNonQuery() As Integer
        Using Befehl As SqliteCommand = SqliteBefehl()
            Return Befehl.ExecuteNonQuery()
        End Using
    End Function
End Class

Public Class OleDbDataAdapter
    Public Property SelectCommand As OleDbCommand

    Public Function Fill(ByVal dataTable As DataTable) As Integer
        Using Befehl As SqliteCommand = SelectCommand.SqliteBefehl(), Adapter As New SqliteDataAdapter(Befehl)
            Return Adapter.Fill(dataTable)
        End Using
    End Function
End Class
