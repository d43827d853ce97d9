' Shows a MediaPortal window listing the ambiences from tbl_Ambiente, with a second list holding
' the actions of the highlighted one from tbl_AmbAktionen. OnPageLoad fills the first list. Each
' up or down move while that list has focus rebuilds the second list through AmbienteAktionen. A
' click loads the same rows again and hands them as AmbAction objects to a clsAmbiente to start.
' Both lists are bound to skin controls 10 and 11, so sconiAmbiente.xml must use those IDs.
Namespace MPsconi
Public Class GuiAmbiente
    Inherits MediaPortal.GUI.Library.GUIWindow
    <MediaPortal.GUI.Library.SkinControl(10)> _
    Protected List_Ambiente As MediaPortal.GUI.Library.GUIListControl = Nothing
    <MediaPortal.GUI.Library.SkinControl(11)> _
    Protected List_Ambiente_Aktions As MediaPortal.GUI.Library.GUIListControl = Nothing

    Public Sub New()
        ' 5262 is the ID under which MediaPortal registers and activates this window.
        GetID = 5262
    End Sub


    Public Overloads Overrides Function Init() As Boolean
        Return Load(MediaPortal.GUI.Library.GUIGraphicsContext.Skin + "\sconiAmbiente.xml")
    End Function
    Public Overrides Sub DeInit()
    End Sub
    Public Overrides Sub OnAction(ByVal [action] As MediaPortal.GUI.Library.Action)
        MyBase.OnAction(action)
        ' The base handler runs first, so the selection has already moved when the action list is
        ' rebuilt for the highlighted ambience.
        If [action].wID = MediaPortal.GUI.Library.Action.ActionType.ACTION_MOVE_UP Or [action].wID = MediaPortal.GUI.Library.Action.ActionType.ACTION_MOVE_DOWN Then

            If Me.List_Ambiente.Focus = True Then
                List_Ambiente_Aktions.Clear()
                Dim AmbAktions As myDB = AmbienteAktionen()

                For i As Integer = 0 To AmbAktions.Dcount - 1
                    Me.List_Ambiente_Aktions.Add(New MediaPortal.GUI.Library.GUIListItem(AmbAktions.DatenausgabeAsString("AmbAction", i)))
                Next
            End If

        End If
    End Sub
    Protected Overrides Sub OnPageLoad()
        MyBase.OnPageLoad()
        Call LoadAmbienteFromDB()
    End Sub


    ''' <summary>
    ''' Die Aktionen des gewählten Ambientes aus tbl_AmbAktionen.
    ''' </summary>
    Private Function AmbienteAktionen() As myDB
        ' Single quotes in the label are doubled, so a name such as Bar's becomes 'Bar''s' in the
        ' query. The ID in the first matching row then selects the actions.
        Dim AmbientenID As New myDB("SELECT * FROM tbl_Ambiente WHERE Ambientename = '" & Replace(List_Ambiente(List_Ambiente.SelectedListItemIndex).Label, "'", "''") & "'", AbfrageArt.Art.Auswahlabfrage, False)
        Return New myDB("SELECT * FROM tbl_AmbAktionen WHERE AmbienteID=" & Convert.ToInt32(AmbientenID.DatenausgabeAsString("ID", 0)), AbfrageArt.Art.Auswahlabfrage, False)
    End Function

    ''' <summary>
    ''' Auswahl eines Ambientes führt seine Aktionen der Reihe nach aus.
    ''' </summary>
    Protected Overrides Sub OnClicked(ByVal controlId As Integer, ByVal control As MediaPortal.GUI.Library.GUIControl, ByVal actionType As MediaPortal.GUI.Library.Action.ActionType)
        If control Is List_Ambiente Then
            Dim AmbAktions As myDB = AmbienteAktionen()
            Dim Aktionen As New List(Of AmbAction)
            For i As Integer = 0 To AmbAktions.Dcount - 1
                ' AktionsArt and ProgressTick come back as text and are converted with CInt, so a
                ' non-numeric value throws here.
                Aktionen.Add(New AmbAction(AmbAktions.DatenausgabeAsString("AmbAction", i), CInt(AmbAktions.DatenausgabeAsString("AktionsArt", i)), CInt(AmbAktions.DatenausgabeAsString("ProgressTick", i))))
            Next
            Dim Ambiente As New clsAmbiente(Aktionen, List_Ambiente(List_Ambiente.SelectedListItemIndex).Label, "")
            Ambiente.StartAmbienteAction()
        End If
        ' The base handler runs for every clicked control, not only after an ambience was started.
        MyBase.OnClicked(controlId, control, actionType)
    End Sub
    Private Sub LoadAmbienteFromDB()
        ' Clearing first stops the list from collecting duplicates each time the page loads again.
        Me.List_Ambiente.Clear()
        Dim Ambiente As New myDB("SELECT * FROM tbl_Ambiente", AbfrageArt.Art.Auswahlabfrage, False)
        For i As Integer = 0 To Ambiente.Dcount - 1
            Me.List_Ambiente.Add(New MediaPortal.GUI.Library.GUIListItem(Ambiente.DatenausgabeAsString("Ambientename", i)))
        Next

    End Sub

End Class
End Namespace
