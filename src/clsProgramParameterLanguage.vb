''' <summary>
''' Converts the language setting between a stored string and an index into MainLanguage's language
''' list. Both conversions probe by switching MainLanguage and then restore the previous selection.
''' Reading falls back to the current UI culture when the stored string is empty or unknown: first
''' an exact LCID match, then a match on the low 8 bits, then "ENG", and finally index 0. Setting
''' Value switches MainLanguage immediately, before the base stores the value.
''' </summary>
Friend Class clsProgramParameterLanguage
    Inherits clsProgramParameter

    Public Sub New()
        MyBase.New("Language", -1L)
    End Sub
    Protected Overrides Function ConvertFromRegistryFormat(ByVal regvalue As String) As Object
        Dim lngResult, lngLastLanguage As Long
        Dim lngSearchLcid As Int32
        Dim i As Int32


        lngResult = -1

        lngLastLanguage = MainLanguage.SelectedIndex

        If regvalue <> "" Then
            If MainLanguage.SetLanguage(regvalue, False) Then
                lngResult = MainLanguage.SelectedIndex
            End If
        End If

        If lngResult < 0 Then
            lngSearchLcid = System.Globalization.CultureInfo.CurrentUICulture.LCID

            'search for exact match
            For i = 0 To MainLanguage.LanguageCount - 1
                If lngSearchLcid = MainLanguage.GetLanguageLcid(i) Then
                    lngResult = i
                    Exit For
                End If
            Next

            'search only for language
            If lngResult < 0 Then
                ' Keeps the low 8 bits, so 2055 And 255 = 7 matches an entry with LCID 1031, since
                ' 1031 And 255 is also 7.
                lngSearchLcid = lngSearchLcid And 255

                For i = 0 To MainLanguage.LanguageCount - 1
                    If lngSearchLcid = (MainLanguage.GetLanguageLcid(i) And 255) Then
                        lngResult = i
                        Exit For
                    End If
                Next
            End If

            If lngResult < 0 Then
                'fall back to English
                If MainLanguage.SetLanguage("ENG", False) Then
                    lngResult = MainLanguage.SelectedIndex
                Else
                    'no English
                    lngResult = 0
                End If
            End If
        End If
        ' Runs on every path, so reading a stored value never leaves a different language
        ' selected.
        MainLanguage.SetLanguage(lngLastLanguage, False)
        Return lngResult
    End Function
    Protected Overrides Function ConvertToRegistryFormat(ByVal value As Object) As String
        Dim g_lngLastLanguage As Long
        Dim strResult As String = ""

        g_lngLastLanguage = MainLanguage.SelectedIndex
        ' An index MainLanguage rejects yields an empty string.
        If MainLanguage.SetLanguage(value, False) Then
            strResult = MainLanguage.SelectedType
        End If
        MainLanguage.SetLanguage(g_lngLastLanguage, False)
        Return strResult
    End Function

    '   ACHTUNG: hier muss im Gegensatz zum Programmstart im MDIMainForm
    '   aus einem Hauptmenu heraus die Sprache umgeschaltet werden
    Friend Overrides Property Value() As Object
        Get
            Return MyBase.Value
        End Get
        Set(ByVal value As Object)
            ' The base value is stored even if SetLanguage reports failure.
            MainLanguage.SetLanguage(value, False)
            MyBase.Value = value
        End Set
    End Property
End Class
