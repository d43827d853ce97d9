''' <summary>
''' Diese Klasse ermöglicht es, einzelne Abfragen an die MPS-Datenbasis zu stellen
''' </summary>
<Serializable()> Public Class AbfrageArt
    ''' <summary>
    ''' Enthält die Bezeichnung der verschiedenen Abfragearten
    ''' </summary>
    Public Enum Art
        ''' <summary>
        ''' The Integer Abfrageart of myDB is compared against these values.
        ''' </summary>
        Auswahlabfrage = 0
        Aktionsabfrage = 1
    End Enum

    ''' <summary>
    ''' Enthält die aktuelle Abfrageart
    ''' </summary>
    Private mAbfr As Art
End Class

''' <summary>
''' Wraps a single query against the Jet database. The constructor runs the query at once, and all
''' reads go through DBDataTable afterwards. Errors are logged and never rethrown, so a failed query
''' looks to the caller like an empty result.
''' </summary>
Public Class myDB

    ''' <summary>
    ''' Created at declaration so the accessors always have a table to read. After a failed query or
    ''' an action query, it has no rows and no columns.
    ''' </summary>
    Public DBDataTable As DataTable = New DataTable
    ''' <summary>
    ''' Stays 0 unless an action query ran ExecuteNonQuery successfully.
    ''' </summary>
    Dim AnzExQuery As Long

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Ermöglicht es die die Datenbank komplett auszulesen. Alle Filter/Abfrageparameter sind in der SQL-Abfrage selbst zu hinterlegen.
    ''' </summary>
    ''' <param name="SQL">Enthält die SQL-Abfrage, die zum Erzeugen einer Teilmenge der Daten genutzt wird.</param>
    ''' <param name="Abfrageart">Abfrageart, z.B. Ablegen der Ergebnistabelle im Arbeitsspeicher, Ausführen einer reinen Aktionsabfrage ohne entsprechende Rückgabe</param>
    Public Sub New(ByVal SQL As String, ByVal Abfrageart As Integer, Optional ByVal ClientDB As Boolean = False)
        Dim Conn As OleDb.OleDbConnection
        Dim Adapter As OleDb.OleDbDataAdapter
        Dim OleCommand As New OleDb.OleDbCommand
        Adapter = New OleDb.OleDbDataAdapter
        Conn = New OleDb.OleDbConnection
        ' Exactly one of these two assignments runs: the local path when ClientDB is set, DBPfad()
        ' otherwise.
        If ClientDB Then
            Conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Parameter.DBPfad_local
        End If
        If Not ClientDB Then
            Conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Parameter.DBPfad()
        End If
        ' Compared against the enum values 0 and 1. Any other integer runs neither branch and
        ' leaves the table empty.
        If Abfrageart = Global.MPSconi.AbfrageArt.Art.Auswahlabfrage Then
            Try ' Auswahlabfrage
                Conn.Open()
                OleCommand.Connection = Conn
                Parameter.myLog("Starte SQL-Abfrage: " + SQL, 0)
                OleCommand.CommandText = SQL
                Adapter.SelectCommand = OleCommand
                ' Fill builds the columns from the result schema and appends the rows.
                Adapter.Fill(DBDataTable)
                Conn.Close()
            Catch ex As Exception
                ' The SQL text is logged with the error so the failing statement can be found.
                ' Only the log tells a failure apart from an empty result.
                Parameter.myLog("Fehler beim laden der Daten oder dem Aufbau der Verbindnung: " + ex.ToString + "-" + SQL, 1)
            Finally
                Conn.Dispose()
            End Try
        End If
        If Abfrageart = Global.MPSconi.AbfrageArt.Art.Aktionsabfrage Then
            Try
                Conn.Open()
                Parameter.myLog("Starte SQL-Aktionsabfrage: " + SQL, 0)
                OleCommand.Connection = Conn
                OleCommand.CommandText = SQL
                AnzExQuery = OleCommand.ExecuteNonQuery
                Parameter.myLog("SQL-Aktionsabfrage wirkte sich auf " & AnzExQuery & " Datensätze aus.", 0)
                Conn.Close()
            Catch ex As Exception
                Parameter.myLog("Fehler in Aktionsabfrage: " & ex.Message & vbNewLine & SQL, 1)
            Finally
                ' Runs on the error path too. Closing an already closed OleDbConnection does not
                ' throw.
                Conn.Close()
                Conn.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Ermöglicht es die die Datenbank komplett auszulesen.
    ''' </summary>
    ''' <param name="Tabellenname">Enthält den Namen der zu ladenden Tabelle der eingestellten Datenbankverbindung</param>
    Public Sub New(ByVal Tabellenname As String, Optional ByVal ClientDB As Boolean = False)
        Dim Conn As OleDb.OleDbConnection
        Dim Adapter As OleDb.OleDbDataAdapter
        Dim OleCommand As New OleDb.OleDbCommand
        Adapter = New OleDb.OleDbDataAdapter
        Conn = New OleDb.OleDbConnection
        If ClientDB Then
            Conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Parameter.DBPfad_local
        End If
        If Not ClientDB Then
            Conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Parameter.DBPfad()
        End If
        Try ' Auswahlabfrage
            Conn.Open()
            Parameter.myLog("Starte Abfrage: SELECT * FROM " & Tabellenname & "", 0)
            OleCommand.Connection = Conn
            ' The table name is inserted unquoted, so names with spaces or reserved words must be
            ' passed in brackets, e.g. "[Meine Tabelle]".
            OleCommand.CommandText = "SELECT * FROM " & Tabellenname & ""
            Adapter.SelectCommand = OleCommand
            Adapter.Fill(DBDataTable)
            Conn.Close()
        Catch ex As Exception
            Parameter.myLog("Fehler beim laden der Daten oder dem aufbau der Verbindnung: " & ex.Message, 1)
        Finally
            Conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' LIefert einen Eintrag als String zurück
    ''' </summary>
    ''' <param name="Spalte">Enthält den Namen der Spalte, dessen Information zurückgegeben werden soll</param>
    ''' <param name="Zeile">Enthält die R-Nr. der Zeile, dessen Informationen zurückgegeben werden sollen</param>
    ''' <returns>Eintrag in Tabellenzelle</returns>
    Function DatenausgabeAsString(ByVal Spalte As Object, ByVal Zeile As Integer) As String
        Dim FoundRows As System.Data.DataRow
        FoundRows = DBDataTable.Rows(Zeile)
        ' Zeile is zero-based, and an index past the last row throws. Spalte can be a column name
        ' or a column index. A DBNull cell cannot be converted to String and throws.
        DatenausgabeAsString = FoundRows.Item(Spalte)
    End Function
    ''' <summary>
    ''' Liefert einen Eintrag als String zurück
    ''' </summary>
    ''' <param name="Spalte">Enthält den Namen der Spalte, dessen Information zurückgegeben werden soll, als String</param>
    ''' <param name="Zeile">Enthält die R-Nr. der Zeile, dessen Informationen zurückgegeben werden sollen</param>
    ''' <returns>Eintrag in Tabellenzelle</returns>
    Function DatenausgabeAsStringWithString(ByVal Spalte As String, ByVal Zeile As Integer) As String
        DatenausgabeAsStringWithString = DBDataTable.Rows(Zeile).Item(Spalte)
    End Function
    ''' <summary>
    ''' Liefert das Ergebnis einer Abfrage als Array zurück. Nicht alle Werte
    ''' </summary>
    ''' <param name="Spalte">Enthält den Namen/die R-Nr. der Spalte, dessen Informationen zurückgegeben werden sollen</param>
    ''' <returns>Liste mit den Werten der Spalte</returns>
    Function DatenArray(ByVal Spalte As Object) As System.Collections.ArrayList
        ' One entry per row, in table order. DBNull cells come back as DBNull.Value, not Nothing.
        Dim DBCounter As Long = 0
        Dim FoundRows As System.Data.DataRow
        DatenArray = New System.Collections.ArrayList
        DatenArray.Clear()
        If DBDataTable.Rows.Count > 0 Then
            For DBCounter = 0 To DBDataTable.Rows.Count - 1
                FoundRows = DBDataTable.Rows(DBCounter)
                DatenArray.Add(FoundRows.Item(Spalte))
            Next
            Return DatenArray
        Else
            ' An empty table still yields a list of Count 1 holding Nothing. Use Dcount to test
            ' for "no rows".
            DatenArray.Add(Nothing)
            Return DatenArray
        End If
    End Function

    ''' <summary>
    ''' Liefert die Anzahl der Datensätze der Ergebnistabelle zurück
    ''' </summary>
    ''' <returns>Anzahl der Datensätze</returns>
    Function Dcount() As Long
        Dcount = DBDataTable.Rows.Count
    End Function

    ''' <summary>
    ''' Liefert die Anzahl der Datensätze, die von einer Aktionsabfrage ausgewirkt wurden, zurück
    ''' </summary>
    ''' <returns>Anzahl der beeinflussten Datensätze</returns>
    Function AnzQuery() As Long
        AnzQuery = AnzExQuery
    End Function

    ''' <summary>
    ''' Liefert die Spaltenüberschriften als Array zurück
    ''' </summary>
    ''' <returns>Array mit Spaltenüberschriften</returns>
    Public Function GetColumnName(Optional ByVal Start As Integer = 0) As System.Collections.ArrayList
        ' Start skips leading columns and must not be negative. Example: 5 columns and Start = 2
        ' give the names of columns 2, 3 and 4. Start >= column count gives an empty list.
        Dim Spaltenname As System.Data.DataColumnCollection = DBDataTable.Columns
        Dim ArrRow As New System.Collections.ArrayList
        For i As Integer = Start To Spaltenname.Count - 1 Step 1
            ArrRow.Add(Spaltenname(i).ColumnName)
        Next
        Return ArrRow
    End Function
End Class
