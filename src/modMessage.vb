' Maps numeric message ids to user texts and shows them. GetMessage first asks the language file,
' section Errors, keyed by the id as text, and falls back to built-in German texts for the
' constants declared here. ShowMessage adds a caption from the language file, fills in fstr,
' formats the text and hands it to the plant manager's message box, returning the user's choice.
' GetMessage needs MainLanguage, and ShowMessage also needs PWPOUiKernel; MainPW sets both during
' startup.
Imports PWId
Imports System.Text
Imports PWUtil4

Module modMessage

    ''' <summary>
    ''' Each value from 1 to 30 is used by exactly one constant, and the number is also the key in
    ''' the Errors section of the language file.
    ''' </summary>
    Public Const MSG_INIT_DEVICECATALOG As Short = 1
    Public Const MSG_NO_CHILDS_AVAILABLE As Short = 2
    Public Const ERR_OBJ_NOT_FOUND As Short = 3
    Public Const ERR_OBJ_LOAD As Short = 4
    Public Const MSG_NO_PARAMETER As Short = 5
    Public Const ERR_OBJ_DOES_NOT_SUPPORT_PWID As Short = 6
    Public Const MSG_ADDIN_DISABLE As Short = 7
    Public Const MSG_UNLOAD_ADDIN_NOT_POSSIBLE As Short = 8
    Public Const MSG_REMOVE_MODULE As Short = 9
    Public Const MSG_DELETE_NOT_POSSIBLE_CONNECT As Short = 10
    Public Const MSG_ERRORTRACE_ADDIN_NOT_FOUND As Short = 11

    ''! Schema not available
    Public Const MSG_XMLSCHEMA_NOT_FOUND As Short = 12

    Public Const MSG_REMOVE_PLANTNODE As Short = 13

    ''! restore last project state
    Public Const MSG_RESTORE_PROJECT_STATE As Short = 14

    ''! remove icon
    Public Const MSG_REMOVE_PLANTICON As Short = 15

    ''! message for changing speichernutzung
    ''-----------------------------------------------------------------------------------
    Public Const MSG_MEMORYMANAGMENT_CHANGED As Short = 16


    ''! cannot start project load
    Public Const MSG_CANNOT_START_PROFILE_LOAD As Short = 17

    ''! profile cannot start layout load project state restoring
    Public Const MSG_CANNOT_START_LAYOUT_LOAD As Short = 18

    ''! cannot connect dtms after project autoconnect
    Public Const MSG_CANNOT_START_CONNECT_DTMS As Short = 19

    ''----------------------------------------------------------------------------------------
    Public Const MSG_CANT_LOAD_MDI_LAYOUT As Short = 20
    Public Const MSG_CANT_LOAD_DOCKING_LAYOUT As Short = 21
    Public Const MSG_CONNECT_DTMS_FAILED As Short = 22
    Public Const MSG_LAYOUT_LOAD_FAILED As Short = 23
    Public Const MSG_PROFILE_LOAD_DEACTIVATED As Short = 24
    Public Const MSG_CANCEL_ACTION As Short = 25
    ''' <summary>
    ''' Out of sequence: 28 is declared here, and 26 and 27 follow below.
    ''' </summary>
    Public Const MSG_CANT_LOAD_TOOL_STRIPS_LAYOUT As Short = 28

    ''! Device download
    Public Const MSG_DOWNLOAD_MODULE As Short = 26


    ''! Data analyzer

    Public Const MSG_DIAGNOSIS_SCAN_ACTIVE As Short = 27
    Public Const MSG_EXCHANGEPROJECTNODE_FAILED As Short = 29
    Public Const MSG_NOHELP_INSTALLED As Short = 30

    Public NoWarningCol As New Collection

    ''' <summary>
    ''' Message ids whose texts come only from the language files (section Errors).
    ''' </summary>
    Public Enum MessageID As Short
        ''' <summary>
        ''' The values continue after 30 so they cannot clash with the constants. GetMessage has no
        ''' built-in text for them, so without a language-file entry ShowMessage shows the default
        ''' text plus the number.
        ''' </summary>
        no_gui_available = 31
        device_replace_success = 32
    End Enum

    Public Sub PrintLangFile()

        Dim id As Short
        Dim msg As String

        ' Tries every id from 1 to 2000. For each id that has text, it calls
        ' MainLanguage.GetString with that text as the default; the returned string is not kept,
        ' so any effect comes from what clsLanguage does with the call.
        For id = 1 To 2000
            msg = modMessage.GetMessage(id)
            If msg <> "" Then
                MainLanguage.GetString("Errors", LTrim(Str(id)), msg)
            End If
        Next
    End Sub

    Public Function GetMessage(ByRef id As Short) As String

        Dim msgstr As String

        ' Str puts a leading space before positive numbers and LTrim removes it, so id 13 looks up
        ' key "13". A language-file entry always takes precedence over the built-in text.
        msgstr = MainLanguage.GetString("Errors", LTrim(Str(id)), "")
        If msgstr = "" Then
            ' Only ids listed here get built-in text; any other id stays empty.
            Select Case id
                Case MSG_NOHELP_INSTALLED
                    msgstr = "Auf Ihrem System ist keine Hilfe installiert. Bitte installieren Sie die Vollversion von QuaneVel."
                Case MSG_EXCHANGEPROJECTNODE_FAILED
                    ' The \n sequences are literal backslash and n characters, because Visual
                    ' Basic strings have no escapes; they stay as written until ShowMessage passes
                    ' the text to FormatString.
                    msgstr = "Beim Austauschen der Geräte ist ein Fehler aufgetreten.\nFehler: %s."
                Case MSG_DOWNLOAD_MODULE
                    msgstr = "Wollen Sie die Daten wirklich auf das Gerät <%s> übertragen?"
                Case MSG_REMOVE_PLANTNODE
                    msgstr = "Wollen Sie den Knoten <%s> wirklich entfernen?"
                Case MSG_REMOVE_PLANTICON
                    msgstr = "Wollen Sie den, dem Knoten <%s> zugeordneten Icon, wirklich entfernen?"
                Case MSG_XMLSCHEMA_NOT_FOUND
                    msgstr = "Schema <%s> not found!"
                Case MSG_DELETE_NOT_POSSIBLE_CONNECT
                    msgstr = "Es ist nicht möglich Geräte vom Projekt zu entfernen, während eine Geräteverbindung offen ist."
                Case MSG_INIT_DEVICECATALOG
                    msgstr = "Wollen Sie die QuaneVel Gerätedatenbank neu erstellen?"
                Case MSG_NO_CHILDS_AVAILABLE
                    ' A doubled quote inside a Visual Basic string gives one quote character, so
                    ' the device name appears in quotes.
                    msgstr = "Mit dem Gerät ""%s"" können keine zusätzlichen Geräte verbunden werden!"
                Case ERR_OBJ_NOT_FOUND
                    ' This text has two %s placeholders and ERR_OBJ_LOAD has three, while
                    ' ShowMessage takes a single fstr; clsStringUtil.FillString decides how they
                    ' are filled.
                    msgstr = "QuaneVel konnte das %s Object <%s> nicht finden!"
                Case ERR_OBJ_LOAD
                    msgstr = "QuaneVel konnte das %s Object <%s> nicht laden!\n" & _
                        "\n" & _
                        "Fehler: %s"
                Case ERR_OBJ_DOES_NOT_SUPPORT_PWID
                    msgstr = "Das Object <%s> unterstützt die QuaneVel Interface Schnittstelle PWID nicht!"
                Case MSG_NO_PARAMETER
                    msgstr = "Das Gerät %s hat keine einstellbaren Parameter."
                Case MSG_ADDIN_DISABLE
                    msgstr = "Das Addin <%s> konnte nicht geladen werden. Es wird deaktiviert!"
                Case MSG_UNLOAD_ADDIN_NOT_POSSIBLE
                    msgstr = "Das Addin konnte nicht entladen werden!"
                Case MSG_REMOVE_MODULE
                    msgstr = "Wollen Sie das Modul ""%s"" wirklich entfernen?"
                Case MSG_ERRORTRACE_ADDIN_NOT_FOUND
                    msgstr = "Das Fehler Monitor Addin konnte nicht gefunden werden. Bitte prüfen Sie, ob das Addin geladen ist."
                Case MSG_RESTORE_PROJECT_STATE
                    msgstr = "Wollen Sie den letzten Zustand des Projektes wiederherstellen?"
                Case MSG_MEMORYMANAGMENT_CHANGED
                    msgstr = "Die Änderung der Einstellung ""Speichernutzung"" wird erst beim nächsten Programmstart aktiv."
                Case MSG_CANNOT_START_PROFILE_LOAD
                    msgstr = "Profil-laden konnte nicht gestartet werden"
                Case MSG_CANNOT_START_LAYOUT_LOAD
                    msgstr = "Projektzustand konnte nicht wiederhergestellt werden. Möglicherweise Profil ist korrupt oder wird nicht unterstützt."
                Case MSG_CANNOT_START_CONNECT_DTMS
                    msgstr = "DTMs konnten nicht verbunden werden. Möglicherweise Profil ist korrupt oder wird nicht unterstützt."
                Case MSG_CANT_LOAD_MDI_LAYOUT
                    msgstr = "Der letzter MDI-Fenster-Ansicht konnte nicht wiederhergestellt werden. Ansicht-Datei ist alt oder korrupt."
                Case MSG_CANT_LOAD_DOCKING_LAYOUT
                    msgstr = "Der letzter Ansicht der dockbare Fenster konnte nicht wiederhergestellt werden. Ansicht-Datei ist alt oder korrupt."
                Case MSG_CONNECT_DTMS_FAILED
                    msgstr = "Bei automatischer Verbindungsaufbau konnte die Verbindung zu einige DTMs nicht auf-/abgebaut werden."
                Case MSG_LAYOUT_LOAD_FAILED
                    msgstr = "Beim Wiederherstellen des Projektzustandes konnten einige Dialoge nicht geöffnet werden."
                Case MSG_PROFILE_LOAD_DEACTIVATED
                    msgstr = "Profil nicht geladen: alle Profil-Optionen sind deaktiviert."

                Case MSG_CANCEL_ACTION
                    msgstr = "Wollen Sie die Aktion ""%s"" wirklich abbrechen? Der Abbruch kann zu Fehlern im Programm oder defekten Projekten führen."

                Case MSG_DIAGNOSIS_SCAN_ACTIVE
                    '' data analyser is active
                    msgstr = "Der vorherige Diagnose-Scan ist noch aktiv! Bitte später erneut versuchen."
                Case MSG_CANT_LOAD_TOOL_STRIPS_LAYOUT
                    msgstr = "Das letzte Layout der Symbolleisten konnte nicht wieder hergestellt werden. Die Datei ist defekt."

            End Select
        End If

        ' An empty string means no text exists for the id.
        Return msgstr

    End Function

    Public Function ShowMessage(ByRef id As Short, _
                    Optional ByRef buttons As PWID.QuaneVelEnumMessageTypes = PWID.QuaneVelEnumMessageTypes.OK, _
                    Optional ByRef helpid As Long = 0, _
                    Optional ByRef fstr As String = "") _
                    As PWID.QuaneVelEnumMessageReturn

        Dim cap As String
        Dim msg As String

        ' The caption comes from the language file, with the program name as the fallback.
        cap = MainLanguage.GetString("frmMessage", "frmMessage", "QuaneVel")
        msg = GetMessage(id)
        ' For an id without text, the default error text is used with the number appended; Str
        ' adds a leading space, so id 99 ends in " 99".
        If msg = "" Then
            msg = MainLanguage.GetString("Errors", "Default", "Programmfehler! Fehlernummer")
            msg = msg & Str(id)
        End If
        ' Placeholders are filled before formatting, so text inside fstr also goes through
        ' FormatString.
        msg = clsStringUtil.FillString(msg, fstr)
        msg = clsStringUtil.FormatString(msg)

        ' The result is the button the user chose in the plant manager's message box, and buttons
        ' decides which buttons are offered.
        ShowMessage = PWPOUiKernel.ShowMessageBox(Nothing, msg, cap, buttons)

        End Function

End Module
