' Parses the process command line into named entries and checks the combination of switches. The
' constructor splits the text into clsCmdLineEntry objects keyed by switch name. Validate then
' picks the leading switch, logs errors for switches that may not accompany it and removes them.
' Entries are read through GetCmdLineEntry, and AddCmdLineEntry replaces or removes a single entry
' afterwards.
Option Strict Off
Option Explicit On

Imports System.IO
Imports PWUtil4
Imports PWUtil4.clsStringUtil

Friend Class clsCmdLine
    Inherits clsBase

    Private m_CmdCol As clsCollection

    '=======================================================================
    ' Eine Commandline-Parameter .......
    '=======================================================================
    'FIELD:         m_CmdCol()
    'CLASS:         clsCmdLine
    'USED BY:        modGlobal
    'DESCRIPTION:   Das Array m_CmdCol enthält die von
    '               QuaneVel entgegengenommen Parameter.
    '               Es wird in münitialize gesetzt und  FRead
    '               nicht verändert.
    'TYPE:          clsCmdLineEntry()
    '=======================================================================
    Friend Sub AddCmdLineEntry(ByVal name As String, ByVal value As String)
        ' Replaces any existing entry of that name, and a failure of Remove on a missing name is
        ' swallowed. An empty value leaves the name removed rather than stored.
        Try
            'Evt. bestehenden Eintrag entfernen
            m_CmdCol.Remove(name)
        Catch ex As Exception
        End Try

        If value <> "" Then
            m_CmdCol.Add(New clsCmdLineEntry(name, value), name)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing once Dispose has released the collection. Validate relies on a missing name
    ''' also giving Nothing.
    ''' </summary>
    Friend Function GetCmdLineEntry(ByVal Name As String) As clsCmdLineEntry
        Dim ret As clsCmdLineEntry = Nothing

        If m_CmdCol IsNot Nothing Then
            ret = m_CmdCol.Item(Name)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' The switches are tried in the order EP, ADDIN, MANU, PROJECT, and the first one present
    ''' wins. The result is True once any of them was found, even if it was then removed as invalid.
    ''' For example, /ADDIN=x without /UITYPE logs an error and removes ADDIN, yet returns True and
    ''' skips the MANU and PROJECT checks.
    ''' </summary>
    Friend Function Validate() As Boolean
        Dim ret As Boolean = False
        Dim cmdl As clsCmdLineEntry
        Dim cmdlUiType As clsCmdLineEntry
        ' Set only for EP and ADDIN, so the EPAPROFILE-without-TEMPLATE check applies just to
        ' those two.
        Dim bCorrect As Boolean = False

        If Not ret Then
            cmdl = GetCmdLineEntry("EP")
            If cmdl IsNot Nothing Then
                ret = True
                bCorrect = True

                CheckCmdLineArgument(cmdl, CCMDLINE_ADDIN)
                CheckCmdLineArgument(cmdl, CCMDLINE_EXCLUSIVEADDIN)
                CheckCmdLineArgument(cmdl, CCMDLINE_MANU)
                CheckCmdLineArgument(cmdl, CCMDLINE_PROJECT)
                CheckCmdLineArgument(cmdl, CCMDLINE_TEMPLATE)
                CheckCmdLineArgument(cmdl, CCMDLINE_UITYPE)
                CheckCmdLineArgument(cmdl, CCMDLINE_CONFIGSTRING)
                CheckCmdLineArgument(cmdl, CCMDLINE_EPAPROFILE)
                CheckCmdLineArgument(cmdl, CCMDLINE_WINDOWTYPE)
            End If
        End If

        If Not ret Then
            cmdl = GetCmdLineEntry(CCMDLINE_ADDIN)
            If cmdl IsNot Nothing Then
                ret = True
                bCorrect = True

                cmdlUiType = GetCmdLineEntry(CCMDLINE_UITYPE)
                If cmdlUiType Is Nothing Then
                    'Fehler ADDIN kann nur mit UITYPE gestartet werden
                    If PWBOError IsNot Nothing Then PWBOError.Add(PWPO, "Cmdline-Argument not supported /ADDIN without /UITYPE!")
                    m_CmdCol.Remove(cmdl.Name)
                    cmdl = Nothing
                End If
            End If

            If cmdl IsNot Nothing Then
                CheckCmdLineArgument(cmdl, CCMDLINE_MANU)
                CheckCmdLineArgument(cmdl, CCMDLINE_PROJECT)
            Else
                ' Reached when ADDIN is absent or was just removed, so a lone EXCLUSIVEADDIN is
                ' dropped as well.
                If GetCmdLineEntry(CCMDLINE_EXCLUSIVEADDIN) IsNot Nothing Then
                    'Fehler EXCLUSIVEADDIN kann nur mit ADDIN gestartet werden
                    If PWBOError IsNot Nothing Then PWBOError.Add(PWPO, "Cmdline-Argument not supported /EXCLUSIVEADDIN without /ADDIN!")
                    m_CmdCol.Remove(CCMDLINE_EXCLUSIVEADDIN)
                End If
            End If

        End If

        If Not ret Then
            cmdl = GetCmdLineEntry(CCMDLINE_MANU)
            If cmdl IsNot Nothing Then
                ret = True

                CheckCmdLineArgument(cmdl, CCMDLINE_TEMPLATE)
                CheckCmdLineArgument(cmdl, CCMDLINE_PROJECT)
            End If
        End If

        If Not ret Then
            cmdl = GetCmdLineEntry(CCMDLINE_PROJECT)
            If cmdl IsNot Nothing Then
                ret = True

                ' The extension check is case-insensitive through ToUpper, and only PW4, PW3 and
                ' PW are accepted. For example, plan.txt removes the PROJECT entry and logs an
                ' error.
                Dim ext As String = clsFile.GetExtension(cmdl.Value).ToUpper

                If ext <> "PW4" And ext <> "PW3" And ext <> "PW" Then
                    If PWBOError IsNot Nothing Then PWBOError.Add(PWPO, "Cmdline-Argument /" & cmdl.Name & ": File extension " & ext & " not supported!")
                    m_CmdCol.Remove(cmdl.Name)
                    cmdl = Nothing
                End If
            End If

            If cmdl IsNot Nothing Then
                CheckCmdLineArgument(cmdl, CCMDLINE_TEMPLATE)
            End If
        End If

        If bCorrect AndAlso GetCmdLineEntry(CCMDLINE_TEMPLATE) Is Nothing AndAlso GetCmdLineEntry(CCMDLINE_EPAPROFILE) IsNot Nothing Then
            'Fehler EPAPROFILE kann nur mit TEMPLATE gestartet werden
            If PWBOError IsNot Nothing Then PWBOError.Add(PWPO, "Cmdline-Argument not supported /EPAPROFILE without /TEMPLATE!")
            m_CmdCol.Remove(CCMDLINE_EPAPROFILE)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' When invargument was given together with cls, it is removed and the logged error names both
    ''' switches.
    ''' </summary>
    Private Sub CheckCmdLineArgument(ByVal cls As clsCmdLineEntry, _
                                     ByVal invargument As String)
        Dim cdml As clsCmdLineEntry = GetCmdLineEntry(invargument)
        If cdml IsNot Nothing Then
            If PWBOError IsNot Nothing Then PWBOError.Add(PWPO, "Cmdline-Argument /" & invargument & " not supported when /" & cls.Name & " is used!")
            m_CmdCol.Remove(invargument)
        End If
    End Sub

    '=======================================================================
    ' CONSTRUCTOR: clsCmdLine: Initialize
    '=======================================================================
    'CLASS:         clsCmdLine
    'LOCATION:      clsCmdLine.cls
    'DESCRIPTION:   - setzt Objekteigenschaften auf Intialwerte
    ' Parameter
    '               - Einlesen der Commandline-Parameter in das
    '               Array m_CmdCol()
    '=======================================================================
    Public Sub New(ByVal cmdline As String, Optional ByVal removeappname As Boolean = True)

        ' Drops the program name: a quoted name is cut up to its closing quote, otherwise up to
        ' the first space.
        If removeappname AndAlso cmdline <> "" Then
            If cmdline.Substring(0, 1) = """" Then
                cmdline = cmdline.Substring(1)
                NextString(cmdline, """", "")
            Else
                NextString(cmdline, " ", "")
            End If
        End If

        m_CmdCol = New clsCollection
        Dim parameter As String
        Dim arg As String
        Dim value As String
        Dim pos As Integer
        cmdline = cmdline.Trim
        Do While cmdline <> ""

            cmdline = cmdline.Trim
            ' A token ends at the next space, and if it holds an unterminated quote, the text up
            ' to the next quote is appended back so quoted values may contain spaces. For
            ' "app.exe" /PROJECT="my file.pw4" the first token is /PROJECT="my, and the rejoined
            ' one is /PROJECT="my file.pw4". This yields the name PROJECT and the value my
            ' file.pw4.
            parameter = NextString(cmdline, " ", "")

            pos = InStr(parameter, """")
            If pos > 0 Then
                If pos < parameter.Length Then
                    If parameter.Substring(parameter.Length - 1, 1) <> """" Then
                        parameter = parameter & " " & NextString(cmdline, """", "") & """"
                    End If
                Else
                    parameter = parameter & " " & NextString(cmdline, """", "") & """"
                End If
            End If

            ' Text after the first equals sign becomes the value, and a switch without one gets an
            ' empty value.
            If InStr(parameter, "=") > 0 Then
                arg = parameter
                parameter = NextString(arg, "=", "")
            Else
                arg = ""
            End If

            If Left(parameter, 1) = "/" Or Left(parameter, 1) = "-" Then
                parameter = parameter.Substring(1)
                If arg <> "" Then
                    '---- remove " from article
                    If Left(arg, 1) = """" Then arg = Mid(arg, 2)
                    If arg <> "" Then
                        If Right(arg, 1) = """" Then
                            arg = Left(arg, arg.Length - 1)
                        End If
                    End If
                End If
            ElseIf parameter.Trim <> "" Then
                '---- this is a project article(needs no keyword)
                arg = parameter
                parameter = ""
                If arg <> "" Then
                    '---- remove " from article
                    If Left(arg, 1) = """" Then arg = Mid(arg, 2)
                End If
                If arg <> "" Then
                    If Right(arg, 1) = """" Then
                        arg = Left(arg, arg.Length - 1)
                    End If
                End If
                ' A bare token right after a valueless TCI switch becomes that switch's value.
                ' Otherwise it is taken as the PROJECT entry, so a plain file name works like
                ' /PROJECT=.
                If arg <> "" AndAlso m_CmdCol.Count > 0 Then
                    Dim cmlentry As clsCmdLineEntry = m_CmdCol.Item(m_CmdCol.Count)
                    If cmlentry.Name = CCMDLINE_TCI AndAlso cmlentry.Value = "" Then
                        m_CmdCol.Remove(m_CmdCol.Count)
                        m_CmdCol.Add(New clsCmdLineEntry(cmlentry.Name, arg), cmlentry.Name)
                        arg = ""
                    End If
                End If

                If arg <> "" Then parameter = CCMDLINE_PROJECT
            End If

            If parameter <> "" Then
                ' The stored name is upper-cased, while the key keeps the spelling that was given.
                m_CmdCol.Add(New clsCmdLineEntry(parameter.ToUpper, arg), parameter)
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Drops the parsed entries before the base class disposes.
    ''' </summary>
    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
        m_CmdCol = Nothing
        Return MyBase.Dispose(disposing)
    End Function
End Class
