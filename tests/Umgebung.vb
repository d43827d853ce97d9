Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports Mono.Data.Sqlite
Imports MediaPortal.GUI.Library

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Legt für einen Test einen eigenen Datenordner mit beiden Datenbanken aus den ausgelieferten
''' SQL-Dateien an und richtet Registry, Skin, Log und Sendeprogramm darauf ein, wie der Start es tut.
''' </summary>
Public Class Umgebung
    Public Shared ReadOnly Ausgabe As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Ordner As String = Path.Combine(Path.GetTempPath(), "MPSconiTest_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly SendeLog As String = Path.Combine(Ordner, "gesendet.log")

    Public Shared Function Stubs() As String
        Dim Verzeichnis As String = Ausgabe
        Do Until Directory.Exists(Path.Combine(Verzeichnis, "stubs", "Programme"))
            Verzeichnis = Path.GetDirectoryName(Verzeichnis.TrimEnd("/"c))
        Loop
        Return Path.Combine(Verzeichnis, "stubs")
    End Function

    Public Sub New()
        Directory.CreateDirectory(Ordner)
        Sql(False, File.ReadAllText(Path.Combine(Ausgabe, "SconiPlugin.sql")))
        Sql(True, File.ReadAllText(Path.Combine(Ausgabe, "SconiPlugin_local.sql")))
        Registry.LocalMachine.CreateSubKey("Software\ConfigSconi").SetValue("ConfigSconi", Ordner)
        Registry.LocalMachine.CreateSubKey("Software\ConfigSconi-DBPfad").SetValue("ConfigSconi", Ordner)
        Log.Datei = Path.Combine(Ordner, "MediaPortal.log")
        GUIGraphicsContext.Skin = Path.Combine(Ausgabe, "skin")
        Environment.SetEnvironmentVariable("SCONI_SENDLOG", SendeLog)
        Environment.SetEnvironmentVariable("PATH", Path.Combine(Stubs(), "Programme") & ":" & Environment.GetEnvironmentVariable("PATH"))
        Sql(False, "UPDATE tbl_Einstellungen SET Wert=@p0 WHERE ID=2", Path.Combine(Stubs(), "Programme", "sconisender"))
        Sql(True, "UPDATE tbl_Einstellungen SET Wert='127.0.0.1' WHERE ID IN (2, 5)")
    End Sub

    ''' <summary>
    ''' Führt SQL in der Server- (local False) oder der lokalen Datenbank aus; Werte als @p0, @p1, ...
    ''' </summary>
    Public Sub Sql(ByVal local As Boolean, ByVal text As String, ParamArray werte() As Object)
        Using Verbindung As New SqliteConnection("Data Source=" & Path.Combine(Ordner, If(local, "SconiPlugin_local.mdb", "SconiPlugin.mdb")))
            Verbindung.Open()
            Using Befehl As New SqliteCommand(text, Verbindung)
                For i As Integer = 0 To werte.Length - 1
                    Befehl.Parameters.AddWithValue("@p" & i, werte(i))
                Next
                Befehl.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Die Befehle, die das Sendeprogramm bekam: wartet bis zu 10 s auf mindestens so viele Zeilen
    ''' und dann kurz auf Nachzügler.
    ''' </summary>
    Public Function Gesendet(Optional ByVal mindestens As Integer = 0) As String()
        Dim Zeilen() As String = {}
        For Versuch As Integer = 1 To 100
            If File.Exists(SendeLog) Then Zeilen = File.ReadAllLines(SendeLog)
            If Zeilen.Length >= mindestens Then Exit For
            Thread.Sleep(100)
        Next
        Thread.Sleep(300)
        Return If(File.Exists(SendeLog), File.ReadAllLines(SendeLog), Zeilen)
    End Function

    Public Function LogText() As String
        Return File.ReadAllText(Log.Datei)
    End Function

    ''' <summary>
    ''' Was eine Aktion auf der Konsole ausgibt, etwa der OK-Dialog des Hosts.
    ''' </summary>
    Public Shared Function Konsole(ByVal Aktion As System.Action) As String
        Dim Alt As TextWriter = Console.Out
        Dim Ausgabe As New StringWriter
        Console.SetOut(Ausgabe)
        Try
            Aktion()
        Finally
            Console.SetOut(Alt)
        End Try
        Return Ausgabe.ToString()
    End Function
    ''' <summary>
    ''' Erzeugt und registriert jedes Fenster des Plug-ins wie der Host; gibt das Hauptfenster zurück.
    ''' </summary>
    Public Shared Function FensterRegistrieren() As MPsconi.GUISconi
        For Each Typ As Type In GetType(myDB).Assembly.GetTypes()
            If Typ.IsSubclassOf(GetType(GUIWindow)) Then
                Dim Fenster As GUIWindow = DirectCast(Activator.CreateInstance(Typ), GUIWindow)
                GUIWindowManager.Add(Fenster)
                Fenster.Init()
            End If
        Next
        Return DirectCast(GUIWindowManager.GetWindow(5260), MPsconi.GUISconi)
    End Function

    Public Shared Sub Aktion(ByVal Fenster As GUIWindow, ByVal Art As Action.ActionType)
        Fenster.OnAction(New Action(Art))
    End Sub

    Public Shared Function Eintraege(ByVal Fenster As GUIWindow, ByVal ID As Integer) As String()
        Return DirectCast(Fenster.Steuerelement(ID), GUIListControl).Eintraege.Select(Function(e) e.Label).ToArray()
    End Function
    ''' <summary>
    ''' Legt ein ausführbares Shell-Skript an.
    ''' </summary>
    Public Shared Sub Skript(ByVal Datei As String, ByVal Befehle As String)
        File.WriteAllText(Datei, "#!/bin/sh" & vbLf & Befehle & vbLf)
        Process.Start("chmod", "+x " & Datei).WaitForExit()
    End Sub
End Class
