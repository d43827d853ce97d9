' Stand-in for the media-center host's GUI library (MediaPortal.GUI.Library). The host program is not
' to be had here: this file holds only the members the plug-in calls, plus what the host stand-in
' (stubs/MediaPortalHost) needs to register windows and print their state. It renders nothing.
Imports System.IO
Imports System.Reflection
Imports System.Xml

Namespace MediaPortal.GUI.Library

    Public Interface ISetupForm
        Function PluginName() As String
        Function Description() As String
        Function Author() As String
        Sub ShowPlugin()
        Function CanEnable() As Boolean
        Function GetWindowId() As Integer
        Function DefaultEnabled() As Boolean
        Function HasSetup() As Boolean
        Function GetHome(ByRef strButtonText As String, ByRef strButtonImage As String, ByRef strButtonImageFocus As String, ByRef strPictureImage As String) As Boolean
    End Interface

    ''' <summary>
    ''' Bindet ein Feld des Fensters an das Steuerelement mit dieser ID aus der Skin-Datei.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)> Public Class SkinControlAttribute
        Inherits Attribute
        Public ReadOnly ID As Integer
        Public Sub New(ByVal id As Integer)
            Me.ID = id
        End Sub
    End Class

    Public Class Action
        Public Enum ActionType
            ACTION_MOVE_UP = 1
            ACTION_MOVE_DOWN = 2
            ACTION_SELECT_ITEM = 3
        End Enum
        Public wID As ActionType
        Public Sub New(ByVal id As ActionType)
            wID = id
        End Sub
    End Class

    Public Class GUIWindow
        Public Enum Window
            WINDOW_DIALOG_OK = 2002
        End Enum

        Public Overridable Property GetID As Integer
        ''' <summary>
        ''' Die Steuerelemente aus der zuletzt geladenen Skin-Datei, in ihrer Reihenfolge.
        ''' </summary>
        Public ReadOnly Steuerelemente As New List(Of GUIControl)
        Private Standardsteuerelement As Integer = -1
        Friend FokusID As Integer = -1
        Private SkinDatei As String

        Public Overridable Function Init() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Liest id, type und visible jedes control-Elements der Skin-Datei und setzt die Felder mit
        ''' SkinControl auf das Steuerelement mit ihrer ID.
        ''' </summary>
        Public Function Load(ByVal skinFile As String) As Boolean
            SkinDatei = skinFile.Replace("\"c, "/"c)
            If Not File.Exists(SkinDatei) Then
                Log.Error("Skin-Datei fehlt: " & SkinDatei)
                Return False
            End If
            Dim Skin As New XmlDocument
            Skin.Load(SkinDatei)
            Steuerelemente.Clear()
            FokusID = -1
            Standardsteuerelement = CInt(If(Skin.SelectSingleNode("/window/defaultcontrol")?.InnerText, "-1"))
            For Each Knoten As XmlNode In Skin.SelectNodes("//control")
                Dim Element As GUIControl
                ' Only these four type names get their own class here. Every other skin type, a
                ' label for example, becomes a GUIButtonControl, while MediaPortal builds a
                ' matching control class for each type.
                Select Case Knoten("type").InnerText
                    Case "sortbutton" : Element = New GUISortButtonControl
                    Case "image" : Element = New GUIImage
                    Case "listcontrol" : Element = New GUIListControl
                    Case "facadeview" : Element = New GUIFacadeControl
                    Case Else : Element = New GUIButtonControl
                End Select
                Element.ID = CInt(Knoten("id").InnerText)
                Element.Fenster = Me
                Element.Visible = Knoten("visible")?.InnerText <> "false"
                Steuerelemente.Add(Element)
            Next
            Dim Typ As Type = Me.GetType()
            Do While Typ IsNot GetType(GUIWindow)
                For Each Feld As FieldInfo In Typ.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                    Dim Attr As SkinControlAttribute = Feld.GetCustomAttribute(Of SkinControlAttribute)()
                    If Attr IsNot Nothing Then Feld.SetValue(Me, Steuerelement(Attr.ID))
                Next
                Typ = Typ.BaseType
            Loop
            Return True
        End Function

        Public Function Steuerelement(ByVal id As Integer) As GUIControl
            Return Steuerelemente.Find(Function(s) s.ID = id)
        End Function

        ''' <summary>
        ''' Was der Host beim Wechsel auf dieses Fenster tut: Steuerelemente neu aus der Skin,
        ''' OnWindowLoaded, OnPageLoad, Fokus auf das Standardsteuerelement.
        ''' </summary>
        Friend Sub Aktivieren()
            If SkinDatei IsNot Nothing Then Load(SkinDatei)
            OnWindowLoaded()
            OnPageLoad()
            GUIControl.FocusControl(GetID, Standardsteuerelement)
        End Sub

        Protected Overridable Sub OnWindowLoaded()
        End Sub
        Protected Overridable Sub OnPageLoad()
        End Sub
        Public Overridable Sub DeInit()
        End Sub
        Protected Overridable Sub OnClicked(ByVal controlId As Integer, ByVal control As GUIControl, ByVal actionType As Action.ActionType)
        End Sub

        ''' <summary>
        ''' Auf/Ab bewegt die Auswahl der Liste mit dem Fokus; Auswählen schaltet eine Sortier-Schaltfläche
        ''' weiter und meldet dann OnClicked für das Steuerelement mit dem Fokus.
        ''' </summary>
        Public Overridable Sub OnAction(ByVal action As Action)
            Dim Fokus As GUIControl = Steuerelement(FokusID)
            Select Case action.wID
                Case Action.ActionType.ACTION_MOVE_UP, Action.ActionType.ACTION_MOVE_DOWN
                    ' Up and down only move the selection of a focused list. In MediaPortal they
                    ' also move the focus between controls along the skin's onup and ondown links,
                    ' which this stub ignores, so focus has to be set with FocusControl.
                    If TypeOf Fokus Is GUIListControl Then DirectCast(Fokus, GUIListControl).Bewegen(If(action.wID = Action.ActionType.ACTION_MOVE_UP, -1, 1))
                Case Action.ActionType.ACTION_SELECT_ITEM
                    If TypeOf Fokus Is GUISortButtonControl Then DirectCast(Fokus, GUISortButtonControl).Weiter()
                    If Fokus IsNot Nothing Then OnClicked(Fokus.ID, Fokus, action.wID)
            End Select
        End Sub
    End Class

    Public NotInheritable Class GUIWindowManager
        Private Shared ReadOnly Fenster As New Dictionary(Of Integer, GUIWindow)
        Public Shared Event OnActivateWindow(ByVal windowId As Integer)
        Public Shared Property ActiveWindow As Integer

        ''' <summary>
        ''' Registriert ein Fenster unter seiner ID, wie der Host es für jedes Fenster des Plug-ins tut.
        ''' </summary>
        Public Shared Sub Add(ByVal window As GUIWindow)
            Fenster(window.GetID) = window
        End Sub

        ''' <summary>
        ''' Das Fenster mit dieser ID; der OK-Dialog (2002) wird beim ersten Aufruf angelegt.
        ''' </summary>
        Public Shared Function GetWindow(ByVal id As Integer) As GUIWindow
            If id = GUIWindow.Window.WINDOW_DIALOG_OK AndAlso Not Fenster.ContainsKey(id) Then Add(New Dialogs.GUIDialogOK)
            Dim Gefunden As GUIWindow = Nothing
            Fenster.TryGetValue(id, Gefunden)
            Return Gefunden
        End Function

        Public Shared Sub ActivateWindow(ByVal id As Integer)
            RaiseEvent OnActivateWindow(id)
            ActiveWindow = id
            Dim Ziel As GUIWindow = Nothing
            If Fenster.TryGetValue(id, Ziel) Then Ziel.Aktivieren()
        End Sub
    End Class

    Public NotInheritable Class GUIGraphicsContext
        Public Shared Skin As String = ""
    End Class

    Public NotInheritable Class GUIPropertyManager
        Public Shared ReadOnly Eigenschaften As New SortedDictionary(Of String, String)
        Public Shared Sub SetProperty(ByVal tag As String, ByVal tagvalue As String)
            SyncLock Eigenschaften
                Eigenschaften(tag) = tagvalue
            End SyncLock
        End Sub
    End Class

    Public Class GUIControl
        Public ID As Integer
        Friend Fenster As GUIWindow
        Public Property Visible As Boolean = True

        ''' <summary>
        ''' Ein Fenster hat höchstens ein Steuerelement mit Fokus.
        ''' </summary>
        Public Property Focus As Boolean
            Get
                Return Fenster IsNot Nothing AndAlso Fenster.FokusID = ID
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    Fenster.FokusID = ID
                ElseIf Focus Then
                    Fenster.FokusID = -1
                End If
            End Set
        End Property

        Public Shared Sub FocusControl(ByVal windowId As Integer, ByVal controlId As Integer)
            Dim Element As GUIControl = GUIWindowManager.GetWindow(windowId)?.Steuerelement(controlId)
            If Element IsNot Nothing Then Element.Focus = True
        End Sub
    End Class

    Public Class GUIButtonControl
        Inherits GUIControl
    End Class

    Public Class GUISortButtonControl
        Inherits GUIButtonControl
        Public ReadOnly SubItems As New List(Of String)
        Public Property SelectedItem As Integer
        Public Property IsAscending As Boolean

        Public Sub AddSubItem(ByVal text As String)
            SubItems.Add(text)
        End Sub

        ''' <summary>
        ''' Zum nächsten Eintrag; nach dem letzten zurück zum ersten mit umgekehrter Richtung.
        ''' </summary>
        Friend Sub Weiter()
            SelectedItem += 1
            If SelectedItem >= SubItems.Count Then
                SelectedItem = 0
                IsAscending = Not IsAscending
            End If
        End Sub
    End Class

    Public Class GUIImage
        Inherits GUIControl
        Public Property FileName As String = ""
        Public Property DiffuseFileName As String
        Public Property FlipY As Boolean
        Public Property KeepAspectRatio As Boolean
        Public Property Zoom As Boolean
        Public Property Centered As Boolean
    End Class

    Public Class GUIListItem
        Public Property Label As String = ""
        Public Property Label2 As String = ""
        Public Property Shaded As Boolean
        Public Sub New()
        End Sub
        Public Sub New(ByVal strLabel As String)
            Label = strLabel
        End Sub
    End Class

    Public Class GUIListControl
        Inherits GUIControl
        Public ReadOnly Eintraege As New List(Of GUIListItem)
        Public ReadOnly Property SelectedListItemIndex As Integer

        Default Public ReadOnly Property Item(ByVal index As Integer) As GUIListItem
            Get
                Return Eintraege(index)
            End Get
        End Property

        Public Sub Add(ByVal item As GUIListItem)
            Eintraege.Add(item)
        End Sub

        Public Sub Clear()
            Eintraege.Clear()
            _SelectedListItemIndex = 0
        End Sub

        Friend Sub Bewegen(ByVal Schritt As Integer)
            _SelectedListItemIndex = Math.Max(0, Math.Min(Eintraege.Count - 1, _SelectedListItemIndex + Schritt))
        End Sub
    End Class

    Public Class GUIFacadeControl
        Inherits GUIListControl
    End Class

    ''' <summary>
    ''' Schreibt in eine Log-Datei, nicht auf den Bildschirm.
    ''' </summary>
    Public NotInheritable Class Log
        Public Shared Datei As String = Path.Combine(Path.GetTempPath(), "MediaPortal.log")
        Private Shared ReadOnly Sperre As New Object

        Public Shared Sub Debug(ByVal text As String)
            Schreiben("DEBUG", text)
        End Sub
        Public Shared Sub Info(ByVal text As String)
            Schreiben("INFO", text)
        End Sub
        Public Shared Sub [Error](ByVal text As String)
            Schreiben("ERROR", text)
        End Sub
        Private Shared Sub Schreiben(ByVal Art As String, ByVal text As String)
            SyncLock Sperre
                File.AppendAllText(Datei, Now.ToString("yyyy-MM-dd HH:mm:ss") & " [" & Art & "] " & text & Environment.NewLine)
            End SyncLock
        End Sub
    End Class
End Namespace

Namespace MediaPortal.Dialogs
    ''' <summary>
    ''' Der OK-Dialog des Hosts: DoModal gibt Überschrift und Zeilen auf der Konsole aus.
    ''' </summary>
    Public Class GUIDialogOK
        Inherits GUI.Library.GUIWindow
        Private Überschrift As String = ""
        Private ReadOnly Zeilen As New SortedDictionary(Of Integer, String)

        Public Sub New()
            GetID = Window.WINDOW_DIALOG_OK
        End Sub
        Public Sub SetHeading(ByVal strLine As String)
            Überschrift = strLine
        End Sub
        Public Sub SetLine(ByVal iLine As Integer, ByVal strLine As String)
            Zeilen(iLine) = strLine
        End Sub
        ''' <summary>
        ''' This stub prints the lines and returns at once. MediaPortal's DoModal shows the dialog
        ''' and returns only after the user closes it.
        ''' </summary>
        Public Sub DoModal(ByVal dwParentId As Integer)
            Console.WriteLine("[Dialog] " & Überschrift)
            For Each Zeile As String In Zeilen.Values
                Console.WriteLine("[Dialog] " & Zeile)
            Next
        End Sub
    End Class
End Namespace
