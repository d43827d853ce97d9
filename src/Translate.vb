''' <summary>
''' Holds German and English text lists from tbl_Translate and returns entries by row index in the
''' language stored in settings row 9.
''' </summary>
Module Translate

    Dim TranslationGer As ArrayList
    Dim TranslationEng As ArrayList
    Public AktSprache As String
    ''' <summary>
    ''' Loads both language lists and returns True; if reading the setting or the English rows fails,
    ''' only the German list is loaded again and German becomes the language.
    ''' </summary>
    Public Function AktuelleSprache() As Boolean
        ' This query sits outside the Try, so its failure reaches the caller rather than the
        ' German fallback.
        Dim Translation As New myDB("SELECT * FROM tbl_Translate", AbfrageArt.Art.Auswahlabfrage, True)
        Try
            Call myLog("Hole Sprachdateien")
            Dim Config As New myDB("SELECT Wert FROM tbl_Einstellungen WHERE ID=9", AbfrageArt.Art.Auswahlabfrage, False)
            AktSprache = Config.DatenausgabeAsString(0, 0)
            Call myLog("Aktuelle Sprache ist " & AktSprache)
            TranslationGer = Translation.DatenArray("German")
            TranslationEng = Translation.DatenArray("English")
            Return True
        Catch ex As Exception
            Call myLog(ex.ToString)
            AktSprache = "German"
            TranslationGer = Translation.DatenArray("German")
        End Try
    End Function
    Public Function c(ByVal Zeile As Long) As String
        Try
            ' Only the exact text German selects the German list; any other setting reads English.
            If AktSprache = "German" Then
                ' Each # becomes a line break, so A#B comes back as two lines.
                If InStr(CType(TranslationGer(Zeile), String), "#") > 0 Then
                    c = Replace(CType(TranslationGer(Zeile), String), "#", vbNewLine)
                Else
                    c = CType(TranslationGer(Zeile), String)
                End If

            Else
                If InStr(CType(TranslationEng(Zeile), String), "#") > 0 Then
                    c = Replace(CType(TranslationEng(Zeile), String), "#", vbNewLine)
                Else
                    c = CType(TranslationEng(Zeile), String)
                End If
            End If
        Catch ex As Exception
            ' An index past the list end, or a list that was never loaded, lands here and yields
            ' ERROR.
            myLog(ex.ToString)
            c = "ERROR"
        End Try
    End Function
End Module
