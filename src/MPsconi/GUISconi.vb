' Lists switchable entries from a database table in a MediaPortal window and sends their on, off
' or dim codes through SendSconi. OnPageLoad calls Load_MainWindow, which reads a stored sort
' code, fills the list through FülleAktorenListe and sets up the sort button. OnWindowLoaded calls
' AktorenlisteWindowsLoaded, which refills the list and shows the first entry's details.
' Parameter.Aktoren is shared state that must stay in step with the items in ListeAktoren, because
' every handler looks up an entry by the list's SelectedListItemIndex. Clicking a list item shows
' the colour buttons, and each colour button sends a code and returns focus to the list.
Imports MediaPortal.GUI.Library
Imports MediaPortal.GUI.Bluray
Imports MediaPortal.Player
Imports MediaPortal.Dialogs
Imports System.Data.OleDb
Imports System.IO
Imports System.Security
Imports MediaPortal.Util
Namespace MPsconi
Public Class GUISconi
    Inherits GUIWindow
    Implements ISetupForm

#Region "Skin"
    ''' <summary>
    ''' The Skincontrol attributes bind these fields to the controls with these IDs in the skin file
    ''' that Init loads. ListeAktoren has ID 4 and ButtonGreen has ID 21, and those same numbers
    ''' appear as literals in the FocusControl calls further down, so renumbering a control in the
    ''' skin means changing them there too.
    ''' </summary>
    <Skincontrol(2)> Protected buttonOne As GUIButtonControl = Nothing
    <Skincontrol(3)> Protected buttonTwo As GUIButtonControl = Nothing
    <Skincontrol(4)> Protected ListeAktoren As GUIFacadeControl = Nothing
    <Skincontrol(5)> Protected AktorBild As GUIImage = Nothing
    <Skincontrol(51)> Protected AktorBild1 As GUIImage = Nothing
    <Skincontrol(31)> Protected SortButton As GUISortButtonControl = Nothing
    <Skincontrol(90)> Protected Schaltungsmenü As GUIImage = Nothing
    <Skincontrol(24)> Protected ButtonDummy As GUIButtonControl = Nothing
    <Skincontrol(21)> Protected ButtonGreen As GUIButtonControl = Nothing
    <Skincontrol(22)> Protected ButtonRed As GUIButtonControl = Nothing
    <Skincontrol(23)> Protected ButtonYellow As GUIButtonControl = Nothing
    <Skincontrol(1020)> Protected ImageDimmbar As GUIImage = Nothing
    <Skincontrol(1021)> Protected ImageNotDimmbar As GUIImage = Nothing
    <Skincontrol(1022)> Protected ImageDimmbar2 As GUIImage = Nothing
    <Skincontrol(1023)> Protected ImageNotDimmbar2 As GUIImage = Nothing
    <Skincontrol(32)> Protected Timerbutton As GUIButtonControl = Nothing
    <Skincontrol(33)> Protected Ambientebutton As GUIButtonControl = Nothing
#End Region

    ''' <summary>
    ''' The ID of this window, for GetID, GetWindowId and the FocusControl calls.
    ''' </summary>
    Private WiD As Integer = 5260
    ''' <summary>
    ''' The handler is added to the global window-activation event, so MPWinChange runs on every
    ''' window switch in MediaPortal, not only when this window opens.
    ''' </summary>
    Public Sub New()
        AddHandler GUIWindowManager.OnActivateWindow, AddressOf MPWinChange
    End Sub
    ''' <summary>
    ''' Passes every activated window ID to Parameter.CheckWindows and logs it. A False result is
    ''' only logged at level 1, and nothing here stops or retries.
    ''' </summary>
    Sub MPWinChange(ByVal WindowsID As Integer)
        Parameter.myLog("Fensterwechsel, WindowsID: " & WindowsID.ToString, 0)
        If Not Parameter.CheckWindows(WindowsID) Then
            Parameter.myLog("Timer für Fensterwechsel wurde aufgrund eines Fehlers beendet!!!!", 1)
        End If
    End Sub
#Region "Plugin Einstellungen"
    ''' <summary>
    ''' PluginName also supplies the home-screen button text in GetHome, so renaming it changes both
    ''' places.
    ''' </summary>
    Public Function PluginName() As String Implements MediaPortal.GUI.Library.ISetupForm.PluginName
        Return "SconiControl"
    End Function
    Public Function Description() As String Implements MediaPortal.GUI.Library.ISetupForm.Description
        Return "Zum Steuern der Wohnung per Sconi"
    End Function
    Public Function Author() As String Implements MediaPortal.GUI.Library.ISetupForm.Author
        Return "ZalnoRex"
    End Function
    ''' <summary>
    ''' The True argument to Shell makes this call wait until the launched Notepad process exits
    ''' before it returns.
    ''' </summary>
    Public Sub ShowPlugin() Implements MediaPortal.GUI.Library.ISetupForm.ShowPlugin
        Shell("notepad.exe", vbNormalFocus, True)
    End Sub

    Public Function CanEnable() As Boolean Implements MediaPortal.GUI.Library.ISetupForm.CanEnable
        Return True
    End Function
    ''' <summary>
    ''' This must return the same WiD as GetID so that the home button opens this window.
    ''' </summary>
    Public Function GetWindowId() As Integer Implements MediaPortal.GUI.Library.ISetupForm.GetWindowId
        Return WiD
    End Function
    Public Function DefaultEnabled() As Boolean Implements MediaPortal.GUI.Library.ISetupForm.DefaultEnabled
        Return True
    End Function
    Public Function HasSetup() As Boolean Implements MediaPortal.GUI.Library.ISetupForm.HasSetup
        Return True
    End Function
    ''' <summary>
    ''' Returning True makes the plugin offer a home entry. Its text comes from PluginName and all
    ''' three image names are left empty.
    ''' </summary>
    Public Function GetHome(ByRef strButtonText As String, ByRef strButtonImage As String, ByRef strButtonImageFocus As String, ByRef strPictureImage As String) As Boolean Implements MediaPortal.GUI.Library.ISetupForm.GetHome
        strButtonText = PluginName()
        strButtonImage = String.Empty
        strButtonImageFocus = String.Empty
        strPictureImage = String.Empty
        Return True
    End Function
#End Region

    ''' <summary>
    ''' The setter ignores its value, so the ID always stays WiD.
    ''' </summary>
    Public Overrides Property GetID() As Integer
        Get
            Return WiD
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Loads sconistart.xml from the current skin folder. The Boolean from Load is passed straight
    ''' back as the result of initialisation.
    ''' </summary>
    Public Overrides Function Init() As Boolean
        Return Load(GUIGraphicsContext.Skin & "\sconistart.xml")
    End Function

    ''' <summary>
    ''' The base class runs first. The main setup happens only when the active window is this
    ''' plugin's own ID.
    ''' </summary>
    Protected Overrides Sub OnPageLoad()
        MyBase.OnPageLoad()
        Select Case GUIWindowManager.ActiveWindow
            Case WiD
                Load_MainWindow()
            Case Else
                MsgBox("Nein")
        End Select
    End Sub 'OnPageLoad
    ''' <summary>
    ''' This also calls FülleAktorenListe, with the default order. Whichever of this path and
    ''' Load_MainWindow runs last decides the order the list shows.
    ''' </summary>
    Protected Overrides Sub OnWindowLoaded()
        MyBase.OnWindowLoaded()
        Select Case GUIWindowManager.ActiveWindow
            Case WiD
                AktorenlisteWindowsLoaded()
        End Select
    End Sub

    ''' <summary>
    ''' Each check compares object references and runs on its own, so one click reaches at most one
    ''' matching handler. The base OnClicked still runs afterwards for default handling. Timerbutton
    ''' and Ambientebutton only switch to windows 5261 and 5262.
    ''' </summary>
    Protected Overrides Sub OnClicked(ByVal controlId As Integer, ByVal control As GUIControl, ByVal actionType As MediaPortal.GUI.Library.Action.ActionType)
        If control Is ListeAktoren Then
            ListeKlick()
        End If
        If control Is SortButton Then
            Aktorenliste_Sortieren()
        End If
        If control Is ButtonGreen Then
            Green_Click()
        End If
        If control Is ButtonRed Then
            Red_Click()
        End If
        If control Is ButtonYellow Then
            Yellow_Click()
        End If
        If control Is Timerbutton Then
            GUIWindowManager.ActivateWindow(5261)
        End If
        If control Is Ambientebutton Then
            GUIWindowManager.ActivateWindow(5262)
        End If
        MyBase.OnClicked(controlId, control, actionType)
    End Sub
    ''' <summary>
    ''' After the base handles the action, the details refresh on a select-item action and also on
    ''' any action while the list has focus, so moving through the list updates them. A select
    ''' action inside the focused list triggers both checks and refreshes twice.
    ''' </summary>
    Public Overrides Sub OnAction(ByVal action As MediaPortal.GUI.Library.Action)
        MyBase.OnAction(action)
        Select Case GUIWindowManager.ActiveWindow
            Case WiD
                If action.wID = MediaPortal.GUI.Library.Action.ActionType.ACTION_SELECT_ITEM Then
                    Aktorenliste_SelectedItem()
                End If
                If ListeAktoren.Focus Then
                    Aktorenliste_SelectedItem()
                End If
        End Select


    End Sub
    ''' <summary>
    ''' Fills the standard OK dialog with a fixed heading and three lines, then shows it modally
    ''' over the active window, so the call blocks until the user closes it.
    ''' </summary>
    Private Sub myDialog(ByVal Text As String, ByVal Text2 As String, ByVal Text3 As String)
        Dim pDlgOK As GUIDialogOK = DirectCast(MediaPortal.GUI.Library.GUIWindowManager.GetWindow(MediaPortal.GUI.Library.GUIWindow.Window.WINDOW_DIALOG_OK), GUIDialogOK)
        pDlgOK.SetHeading("Dialog")
        pDlgOK.SetLine(1, Text)
        pDlgOK.SetLine(2, Text2)
        pDlgOK.SetLine(3, Text3)
        pDlgOK.DoModal(GUIWindowManager.ActiveWindow)
        Exit Sub
    End Sub

    Private Sub Load_MainWindow()
        'Sub zum Laden des MainFensters

        AktorBild1.Visible = False
        AktorBild.Visible = True

        GUIPropertyManager.SetProperty("#header.label", "Sconi Control - Control your Home")


        'Aktuelle Sortierung aus der DB abrufen und übersetzen.
        Parameter.myLog("Hole aktuelle Sprache...", 0)
        ' The current language has to be loaded before the Translate.c calls below that fill the
        ' sort button.
        Translate.AktuelleSprache()
        Parameter.myLog("Aktuelle Sprache: " + Translate.AktSprache, 0)
        Parameter.myLog("Hole Sortierung für Aktoren aus der Datenbank...", 0)
        Dim Sort As String = ""
        ' Setting row 4 of tbl_Einstellungen holds the sort code as text. DatenausgabeAsString
        ' takes the column first and the row second, as the loop in FülleAktorenListe shows, so
        ' (0, 0) is the Wert column of the first row.
        Dim DB_Sort As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=4", AbfrageArt.Art.Auswahlabfrage, False)
        Parameter.myLog("Sortierung: " & DB_Sort.DatenausgabeAsString(0, 0), 0)

        ' Codes 0 to 5 map to name, priority or distance, with even codes adding DESC, as the
        ' sort button shows them. Any other stored value leaves Sort empty.
        Select Case DB_Sort.DatenausgabeAsString(0, 0)
            Case "0"
                Sort = "Aktorenname DESC"
            Case "1"
                Sort = "Aktorenname"
            Case "2"
                Sort = "Priorität DESC"
            Case "3"
                Sort = "Priorität"
            Case "4"
                Sort = "Entfernung DESC"
            Case "5"
                Sort = "Entfernung"
        End Select
        Parameter.myLog("Es wird nach '" & Sort & "' sortiert!", 0)

        'Aktorenliste befüllen
        FülleAktorenListe(Sort)

        'Sortierungsbutton befüllen
        Parameter.myLog("Fülle Sortierungsbutton mit Übersetzungen", 0)
        ' Sub-items are added in the order name, priority, distance, which gives them SelectedItem
        ' indexes 0, 1 and 2. Both the mapping below and Aktorenliste_Sortieren depend on that
        ' order.
        SortButton.AddSubItem(Translate.c(20))
        SortButton.AddSubItem(Translate.c(22))
        ' Left with InStr keeps the text up to and including its first space, so "abc def" becomes
        ' "abc ". If the text has no space, InStr returns 0 and the label becomes an empty string.
        SortButton.AddSubItem(Left(Translate.c(23), InStr(Translate.c(23), " ", CompareMethod.Text)))
        Parameter.myLog("Füllen abgeschlossen", 0)

        'Akutelle Sortierung aus der Datenbank in den Button einlesen
        Parameter.myLog("Hole aktuelle Sotierung aus der DB und weise dem Button zu...", 0)
        ' Reads the same setting again and splits it into button state: the code divided by 2
        ' gives SelectedItem, and an odd code means ascending. For example, "3" gives item 1
        ' ascending, and "4" gives item 2 descending. Any other value leaves the button as it was.
        Dim DB_Sort2 As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=4", AbfrageArt.Art.Auswahlabfrage, False)
        Select Case DB_Sort2.DatenausgabeAsString(0, 0)
            Case "0"
                Parameter.myLog("Sortierung: Nach Name Absteigend", 0)
                SortButton.SelectedItem = 0
                SortButton.IsAscending = False
            Case "1"
                Parameter.myLog("Sortierung: Nach Name Aufsteigend", 0)
                SortButton.SelectedItem = 0
                SortButton.IsAscending = True
            Case "2"
                Parameter.myLog("Sortierung: Nach Priorität Absteigend", 0)
                SortButton.SelectedItem = 1
                SortButton.IsAscending = False
            Case "3"
                Parameter.myLog("Sortierung: Nach Priorität Aufsteigend", 0)
                SortButton.SelectedItem = 1
                SortButton.IsAscending = True
            Case "4"
                Parameter.myLog("Sortierung: Nach Entfernung Absteigend", 0)
                SortButton.SelectedItem = 2
                SortButton.IsAscending = False
            Case "5"
                Parameter.myLog("Sortierung: Nach Entfernung Aufsteigend", 0)
                SortButton.SelectedItem = 2
                SortButton.IsAscending = True
        End Select
        Parameter.myLog("Erledigt", 0)

    End Sub
    ''' <summary>
    ''' This reverses the mapping in Load_MainWindow: Wert is SelectedItem times 2, plus 1 when
    ''' ascending. For example, distance ascending is 2*2+1 = 5. A SelectedItem outside 0 to 2 keeps
    ''' Wert at 0.
    ''' </summary>
    Private Sub Aktorenliste_Sortieren()
        'Funktion die bei einer Neuen Sortierung der Aktoren ausgeführt wird
        'Sie speichert den Standart in der Datenbank und frischt anschließend die Liste auf

        Parameter.myLog("Die Sortierung wurde geändert...speichere Wert in die DB...)", 0)
        Dim Wert As Integer = 0
        If SortButton.IsAscending Then
            If SortButton.SelectedItem = 0 Then
                Wert = 1
            End If
            If SortButton.SelectedItem = 1 Then
                Wert = 3
            End If
            If SortButton.SelectedItem = 2 Then
                Wert = 5
            End If
            Dim DBSort As New myDB("Update tbl_Einstellungen Set Wert='" & Wert & "' where ID=4", AbfrageArt.Art.Aktionsabfrage, False)
            ' AnzQuery is logged as the number of changed rows. The value is written as a quoted
            ' string, the same text form the select below reads back.
            Parameter.myLog("Wert wurde gespeichert...Es wurden " & DBSort.AnzQuery & "DS geändert.", 0)
        Else

            If SortButton.SelectedItem = 0 Then
                Wert = 0
            End If
            If SortButton.SelectedItem = 1 Then
                Wert = 2
            End If
            If SortButton.SelectedItem = 2 Then
                Wert = 4
            End If
            Dim DBSort As New myDB("Update tbl_Einstellungen Set Wert='" & Wert & "' where ID=4", AbfrageArt.Art.Aktionsabfrage, False)
            Parameter.myLog("Wert wurde gespeichert...Es wurden " & DBSort.AnzQuery & "DS geändert.", 0)
        End If


        ' The list is rebuilt from the value read back from the database rather than from the
        ' button, so what is shown always matches what was stored.
        Parameter.myLog("Hole Sortierung für Aktoren aus der Datenbank...", 0)
        Dim Sort As String = ""
        Dim DB_Sort As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=4", AbfrageArt.Art.Auswahlabfrage, False)
        Parameter.myLog("Sortierung: " & DB_Sort.DatenausgabeAsString(0, 0), 0)

        Select Case DB_Sort.DatenausgabeAsString(0, 0)
            Case "0"
                Sort = "Aktorenname DESC"
            Case "1"
                Sort = "Aktorenname"
            Case "2"
                Sort = "Priorität DESC"
            Case "3"
                Sort = "Priorität"
            Case "4"
                Sort = "Entfernung DESC"
            Case "5"
                Sort = "Entfernung"
        End Select
        Parameter.myLog("Es wird nach '" & Sort & "' sortiert!", 0)

        FülleAktorenListe(Sort)

    End Sub

    ''' <summary>
    ''' The selected list index is used directly as the index into Parameter.Aktoren. This only
    ''' holds because FülleAktorenListe adds entries to both collections in the same loop and order.
    ''' Leaving early on an empty collection avoids an index out of range.
    ''' </summary>
    Private Sub Aktorenliste_SelectedItem()
        If Parameter.Aktoren.Count = 0 Then Exit Sub
        AktorBild.FlipY = True
        AktorBild.DiffuseFileName = "Thumb_Mask.png"
        AktorBild.KeepAspectRatio = True
        AktorBild.Zoom = False
        AktorBild.Centered = True

        AktorBild1.FlipY = True
        AktorBild1.DiffuseFileName = "Thumb_Mask.png"
        AktorBild1.KeepAspectRatio = True
        AktorBild1.Zoom = False
        AktorBild1.Centered = True
        GUIPropertyManager.SetProperty("#description", Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Aktorbeschreibung)
        GUIPropertyManager.SetProperty("#Priority", "Priorität des Aktors: " & (Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Priority).ToString)
        GUIPropertyManager.SetProperty("#Entfernung", "Der Aktor ist " & Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Entfernung.ToString & " Meter vom Sender entfernt.")
        ' This compares the device's own room field with the marker that FülleAktorenListe shows
        ' as "N/A" in the list label.
        If Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).AktorRaum = "Nicht zugeordnet" Then
            GUIPropertyManager.SetProperty("#inRoom", "Aktor ist keinem Raum zugeordnet.")
        Else
            GUIPropertyManager.SetProperty("#inRoom", "Aktor ist in Raum: " & Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).AktorRaum)
        End If
        If Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Dimmbar = True Then
            ImageDimmbar2.Visible = True
            ImageNotDimmbar2.Visible = False
        Else
            ImageDimmbar2.Visible = False
            ImageNotDimmbar2.Visible = True
        End If
        ' Both images show the entry's picture when its file exists. Otherwise both fall back to
        ' Parameter.LoadNoPic, so a stale picture from the previous entry never stays on screen.
        If (System.IO.File.Exists(Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Aktorbild)) Then
            AktorBild1.FileName = Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Aktorbild
            AktorBild.FileName = Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Aktorbild
        Else
            AktorBild.FileName = Parameter.LoadNoPic
            AktorBild1.FileName = Parameter.LoadNoPic
        End If
    End Sub
    ''' <summary>
    ''' Clearing first and then calling FülleAktorenListe with no argument rebuilds the list in ID
    ''' order. The details below always show entry 0, not the current selection.
    ''' </summary>
    Private Sub AktorenlisteWindowsLoaded()
        Parameter.Aktoren.Clear()
        FülleAktorenListe()
        AktorBild.FlipY = True
        AktorBild.DiffuseFileName = "Thumb_Mask.png"
        AktorBild.KeepAspectRatio = True
        AktorBild.Zoom = False
        AktorBild.Centered = True

        AktorBild1.FlipY = True
        AktorBild1.DiffuseFileName = "Thumb_Mask.png"
        AktorBild1.KeepAspectRatio = True
        AktorBild1.Zoom = False
        AktorBild1.Centered = True

        ' An empty device table leaves the details empty.
        If Parameter.Aktoren.Count = 0 Then Exit Sub
        GUIPropertyManager.SetProperty("#description", Parameter.Aktoren.Item(0).Aktorbeschreibung)
        GUIPropertyManager.SetProperty("#Priority", "Priorität des Aktors: " & (Parameter.Aktoren.Item(0).Priority).ToString)
        GUIPropertyManager.SetProperty("#Entfernung", "Der Aktor ist " & Parameter.Aktoren.Item(0).Entfernung.ToString & " Meter vom Sender entfernt.")
        If Parameter.Aktoren.Item(0).AktorRaum = "Nicht zugeordnet" Then
            GUIPropertyManager.SetProperty("#inRoom", "Aktor ist keinem Raum zugeordnet.")
        Else
            GUIPropertyManager.SetProperty("#inRoom", "Aktor ist in Raum: " & Parameter.Aktoren.Item(0).AktorRaum)
        End If
        If Parameter.Aktoren.Item(0).Dimmbar = True Then
            ImageDimmbar2.Visible = True
            ImageNotDimmbar2.Visible = False
        Else
            ImageDimmbar2.Visible = False
            ImageNotDimmbar2.Visible = True
        End If
        If (System.IO.File.Exists(Parameter.Aktoren.Item(0).Aktorbild)) Then
            AktorBild1.FileName = Parameter.Aktoren.Item(0).Aktorbild
            AktorBild.FileName = Parameter.Aktoren.Item(0).Aktorbild
        Else
            AktorBild.FileName = Parameter.LoadNoPic
            AktorBild1.FileName = Parameter.LoadNoPic
        End If
    End Sub
#Region "Aktorendaten laden und listet füllen"
    ''' <summary>
    ''' Sortierung is appended directly after ORDER BY, so it must be a valid column list for
    ''' tbl_Aktoren. Callers pass either "ID" or one of the six strings built from the stored sort
    ''' code.
    ''' </summary>
    Private Sub FülleAktorenListe(Optional ByVal Sortierung As String = "ID")
        'Die Aktorenliste mit Daten aus der DB füllen
        Log.Info("||SconiPlugin||: Lade Hauptscreen")
        ListeAktoren.Clear()

        Log.Info("||SconiPlugin||: Fuelle Aktorenliste mit Daten aus der DB")
        Log.Info("||SconiPlugin||: Pfad zur DB: " + Parameter.DBPfad())
        ' Parameter.Aktoren is cleared only after the query, and ListeAktoren was cleared above,
        ' so both start empty before the loop adds to them in step.
        Dim AktorDB As myDB = New myDB("SELECT * FROM tbl_Aktoren ORDER BY " & Sortierung, AbfrageArt.Art.Auswahlabfrage, False)
        Parameter.Aktoren.Clear()
        For i As Integer = 0 To AktorDB.Dcount - 1
            Dim ListeItems As New GUIListItem
            ' The constructor arguments do not follow column order: columns 0 and 1 come first,
            ' columns 4 to 11 follow, and columns 2 and 3 come just before the last one. CInt and
            ' CBool throw if columns 0, 2, 3, 8 or 9 hold text that cannot be converted.
            Dim AktorObjekt As New clsAktoren(CInt(AktorDB.DatenausgabeAsString(0, i)), AktorDB.DatenausgabeAsString(1, i), AktorDB.DatenausgabeAsString(4, i), AktorDB.DatenausgabeAsString(5, i), AktorDB.DatenausgabeAsString(6, i), AktorDB.DatenausgabeAsString(7, i), CBool(AktorDB.DatenausgabeAsString(8, i)), CInt(AktorDB.DatenausgabeAsString(9, i)), AktorDB.DatenausgabeAsString(10, i), CInt(AktorDB.DatenausgabeAsString(2, i)), CInt(AktorDB.DatenausgabeAsString(3, i)), AktorDB.DatenausgabeAsString(11, i))
            Parameter.Aktoren.Add(AktorObjekt)
            ListeItems.Label = AktorObjekt.Aktorenname

            'Raum (Label2)
            If AktorObjekt.AktorRaum = "Nicht zugeordnet" Then
                ListeItems.Label2 = ("N/A")
            Else
                ' Room names are cut to 15 characters for the second label. A 20-character name
                ' shows only its first 15, and shorter names pass through unchanged.
                ListeItems.Label2 = Left(AktorObjekt.AktorRaum, 15)
            End If

            ListeItems.Shaded = True
            ListeAktoren.Add(ListeItems)
        Next

        Log.Info("||SconiPlugin||: Liste wurde mit " & (Parameter.Aktoren.Count) & " Aktoren befuellt.")


        Log.Info("||SconiPlugin||: Bildeigenschaften werden zugewiesen und Platzhalterbild wird geladen.")
        AktorBild.FlipY = True
        AktorBild.DiffuseFileName = "Thumb_Mask.png"
        ' This indexes the list with the current selection when the query returned a device.
        If Parameter.Aktoren.Count > 0 Then AktorBild.FileName = Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Aktorbild
        AktorBild.KeepAspectRatio = True
        AktorBild.Zoom = False
        AktorBild.Centered = True

    End Sub

    ''' <summary>
    ''' Leaving early on an empty collection avoids indexing an empty list. Otherwise this switches
    ''' the detail view to the second image and shows the on and off buttons. The yellow button
    ''' appears only for dimmable entries. Focus moves to control 21, which is ButtonGreen.
    ''' </summary>
    Private Sub ListeKlick()
        If Parameter.Aktoren.Count = 0 Then Exit Sub
        If Parameter.Aktoren.Item(ListeAktoren.SelectedListItemIndex).Dimmbar = True Then
            ImageDimmbar2.Visible = True
            ImageNotDimmbar2.Visible = False
        Else
            ImageDimmbar2.Visible = False
            ImageNotDimmbar2.Visible = True
        End If
        AktorBild.Visible = False
        AktorBild1.Visible = True
        ButtonGreen.Visible = True
        ButtonRed.Visible = True
        ButtonGreen.Focus = True
        GUIControl.FocusControl(WiD, 21)
        ButtonYellow.Visible = Parameter.Aktoren(ListeAktoren.SelectedListItemIndex).Dimmbar
    End Sub

#End Region
#Region "Zu schaltende Geräte"


    ''' <summary>
    ''' Sends the selected entry's CodeOff with a second argument of 1. Building the SendSconi
    ''' object is the only send step here, and the object is not used again. Focus then returns to
    ''' control 4, the list.
    ''' </summary>
    Private Sub Red_Click()
        AktorBild1.Visible = False
        Dim SconiC As SendSconi = New SendSconi(Parameter.Aktoren(ListeAktoren.SelectedListItemIndex).CodeOff, 1)
        GUIControl.FocusControl(WiD, 4)
        ListeAktoren.Focus = True

    End Sub
    ''' <summary>
    ''' Same as Red_Click, except it sends CodeOn. It reads the selected index at click time, which
    ''' is the entry that ListeKlick prepared the buttons for.
    ''' </summary>
    Private Sub Green_Click()
        AktorBild1.Visible = False
        Dim SconiC As SendSconi = New SendSconi(Parameter.Aktoren(ListeAktoren.SelectedListItemIndex).CodeOn, 1)
        GUIControl.FocusControl(WiD, 4)
        ListeAktoren.Focus = True

    End Sub
    ''' <summary>
    ''' Sends the same CodeOn as Green_Click. The only difference is that the second argument is the
    ''' entry's DimmAnzahl instead of 1.
    ''' </summary>
    Private Sub Yellow_Click()
        AktorBild1.Visible = False
        Dim SconiC As SendSconi = New SendSconi(Parameter.Aktoren(ListeAktoren.SelectedListItemIndex).CodeOn, Parameter.Aktoren(ListeAktoren.SelectedListItemIndex).DimmAnzahl)
        GUIControl.FocusControl(WiD, 4)
        ListeAktoren.Focus = True

    End Sub
#End Region
End Class
End Namespace
