' Stand-in for the media-center host program. It sets the registry values of the plug-in's data
' folder, loads the plug-in, registers each of its windows with the window manager, and reads the
' host's commands from standard input, one a line. After each command it prints the active window.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports MediaPortal.GUI.Library

''' <summary>
''' Every GUIWindow subclass in the plug-in is created, added and given Init before the command loop
''' starts, and the last one that also implements ISetupForm is kept in Setup for the home and setup
''' commands. Each input line gets " 0" appended, so end of input becomes quit and a bare open or
''' focus targets 0. An exception from a command is printed, and Zeigen still prints the window
''' state afterwards.
''' </summary>
Module Host
    Private Setup As ISetupForm

    ''' <summary>
    ''' Aufruf: MediaPortalHost.exe &lt;Plug-in-DLL&gt; &lt;Datenordner&gt;
    ''' </summary>
    Sub Main(ByVal args() As String)
        Dim Daten As String = Path.GetFullPath(args(1))
        Registry.LocalMachine.CreateSubKey("Software\ConfigSconi").SetValue("ConfigSconi", Daten)
        Registry.LocalMachine.CreateSubKey("Software\ConfigSconi-DBPfad").SetValue("ConfigSconi", Daten)
        Log.Datei = Path.Combine(Daten, "MediaPortal.log")
        Dim PlugIn As Assembly = Assembly.LoadFrom(Path.GetFullPath(args(0)))
        GUIGraphicsContext.Skin = Path.Combine(Path.GetDirectoryName(PlugIn.Location), "skin")
        For Each Typ As Type In PlugIn.GetTypes()
            If Typ.IsSubclassOf(GetType(GUIWindow)) Then
                Dim Fenster As GUIWindow = DirectCast(Activator.CreateInstance(Typ), GUIWindow)
                GUIWindowManager.Add(Fenster)
                Fenster.Init()
                If TypeOf Fenster Is ISetupForm Then Setup = DirectCast(Fenster, ISetupForm)
            End If
        Next
        Console.WriteLine("Befehle: home, setup, open N, up, down, select, focus N, quit")
        Do
            Console.Write("> ")
            Dim Teile() As String = (If(Console.ReadLine(), "quit") & " 0").Trim().Split(" "c)
            Dim Aktiv As GUIWindow = GUIWindowManager.GetWindow(GUIWindowManager.ActiveWindow)
            Try
                Select Case Teile(0)
                    Case "quit"
                        Return
                    Case "home"
                        Dim Text As String = "", Bild As String = "", BildFokus As String = "", Vorschau As String = ""
                        Setup.GetHome(Text, Bild, BildFokus, Vorschau)
                        Console.WriteLine("Plug-in: " & Setup.PluginName() & " - " & Setup.Description() & " (" & Setup.Author() & ")")
                        Console.WriteLine("Home-Schaltfläche: " & Text & ", Fenster " & Setup.GetWindowId() & ", aktivierbar " & Setup.CanEnable() & ", standardmäßig aktiv " & Setup.DefaultEnabled() & ", Einstellungen " & Setup.HasSetup())
                    Case "setup"
                        Setup.ShowPlugin()
                    Case "open"
                        GUIWindowManager.ActivateWindow(CInt(Teile(1)))
                    Case "up"
                        Aktiv?.OnAction(New Action(Action.ActionType.ACTION_MOVE_UP))
                    Case "down"
                        Aktiv?.OnAction(New Action(Action.ActionType.ACTION_MOVE_DOWN))
                    Case "select"
                        Aktiv?.OnAction(New Action(Action.ActionType.ACTION_SELECT_ITEM))
                    Case "focus"
                        GUIControl.FocusControl(GUIWindowManager.ActiveWindow, CInt(Teile(1)))
                    Case Else
                        Console.WriteLine("Befehle: home, setup, open N, up, down, select, focus N, quit")
                End Select
            Catch ex As Exception
                ' Wie der Host: ein Fehler des Plug-ins wird gemeldet, das Programm läuft weiter.
                Console.WriteLine("Fehler im Plug-in: " & ex.GetType().Name & ": " & ex.Message)
            End Try
            Zeigen()
        Loop
    End Sub

    ''' <summary>
    ''' Gibt das aktive Fenster als Text aus: jedes Steuerelement, Listen, Bilder, die Sortierung und
    ''' alle Eigenschaften.
    ''' </summary>
    Private Sub Zeigen()
        Dim Fenster As GUIWindow = GUIWindowManager.GetWindow(GUIWindowManager.ActiveWindow)
        Console.WriteLine("Fenster " & GUIWindowManager.ActiveWindow & If(Fenster Is Nothing, " (kein Fenster des Plug-ins)", ""))
        For Each Element As GUIControl In If(Fenster?.Steuerelemente, New List(Of GUIControl))
            Dim Zeile As String = "  " & Element.ID & " " & Element.GetType().Name & If(Element.Visible, " sichtbar", " verborgen") & If(Element.Focus, " [Fokus]", "")
            If TypeOf Element Is GUIImage Then Zeile &= " Datei: " & DirectCast(Element, GUIImage).FileName
            If TypeOf Element Is GUISortButtonControl Then
                Dim Sortierung As GUISortButtonControl = DirectCast(Element, GUISortButtonControl)
                Zeile &= " Eintrag " & Sortierung.SelectedItem & " '" & If(Sortierung.SelectedItem < Sortierung.SubItems.Count, Sortierung.SubItems(Sortierung.SelectedItem), "") & "'" & If(Sortierung.IsAscending, " aufsteigend", " absteigend")
            End If
            Console.WriteLine(Zeile)
            If TypeOf Element Is GUIListControl Then
                Dim Liste As GUIListControl = DirectCast(Element, GUIListControl)
                For i As Integer = 0 To Liste.Eintraege.Count - 1
                    Console.WriteLine(If(i = Liste.SelectedListItemIndex, "    > ", "      ") & Liste(i).Label & " | " & Liste(i).Label2)
                Next
            End If
        Next
        SyncLock GUIPropertyManager.Eigenschaften
            For Each Eigenschaft As KeyValuePair(Of String, String) In GUIPropertyManager.Eigenschaften
                Console.WriteLine("  " & Eigenschaft.Key & " = " & Eigenschaft.Value)
            Next
        End SyncLock
    End Sub
End Module
