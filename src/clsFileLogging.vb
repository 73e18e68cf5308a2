' Receives log entries from PWBOLog as a registered event sink and appends them to a text file,
' stamping each line with the time. The constructor writes a header line with the assembly name
' and version details before registering. OnAdd fetches each entry by id and writes its
' description line by line, and Dispose unregisters the sink.
Imports PWID
Imports PWID.QuaneVelEnumLogTyp
Imports PWUtil4
''' <summary>
''' Log sink for QUANEVEL.LOG in the startup folder. The constructor empties the file, so it covers
''' a single run.
''' </summary>
Public Class clsFileLogging
    Inherits PWUtil4.clsPWBase
    Implements IQuaneVelLogEvents

    ''' <summary>
    ''' Each call gets an unused file number from FreeFile, opens the file in append mode, writes
    ''' one line and closes it, so no handle stays open between entries. The timestamp uses a
    ''' 24-hour clock.
    ''' </summary>
    Private Sub PrintLog(ByRef text As String)
        Dim FileId As Short

        FileId = CShort(FreeFile())
        FileOpen(FileId, Application.StartupPath & "\QUANEVEL.LOG", OpenMode.Append)
        PrintLine(FileId, Strings.Format(Now, "yyyy-MM-dd HH:mm:ss") & ": " & text)
        FileClose(FileId)

    End Sub

    Public Overrides ReadOnly Property IQuaneVelDescriptor_id() As String
        Get
            IQuaneVelDescriptor_id = CCLASSID_FILELOG
        End Get
    End Property

    Public Overrides ReadOnly Property IQuaneVelDescriptor_typ() As PWID.QuaneVelEnumObjectTyp
        Get
            IQuaneVelDescriptor_typ = PWID.QuaneVelEnumObjectTyp.PWObjekt
        End Get
    End Property


    Public Sub OnAdd(ByVal id As String) Implements PWID.IQuaneVelLogEvents.onAdd
        Dim obj As IQuaneVelLogDescriptor
        Dim Src As String
        Dim LenLine As Integer
        Dim prefix As String
        Dim strMsg As String
        Dim strLine As String
        Dim nLine As Short
        Dim multiline As Boolean

        obj = PWBOLog.LogItem(id)
        If obj Is Nothing Then Exit Sub

        ' From here on, errors such as a failed write are skipped so that a logging problem does
        ' not interrupt whoever added the entry.
        On Error Resume Next

        ' The prefix is the type name of the entry's source followed by ": ".
        prefix = TypeName(obj.Source) & ": "

        LenLine = Len(obj.Description)
        strMsg = obj.Description
        '(         1         2         3         4         5         6         )'
        '(123456789012345678901234567890123456789012345678901234567890123456789)'

        strLine = ""
        nLine = 0

        strLine = ""
        nLine = 0
        multiline = False
        Do
            ' Empty lines are skipped; the loop stops when the message is used up.
            strLine = clsStringUtil.NextString(strMsg, vbNewLine)
            If strLine <> "" Then
                PrintLog(prefix & strLine)
                multiline = False
                nLine = 0
                strLine = ""
                ' After the first printed line, the prefix becomes spaces of the same length, so
                ' continuation lines align under the first line's text.
                prefix = Space(Len(prefix))
            ElseIf strMsg = "" Then
                Exit Do
            End If
        Loop
        If nLine > 0 Then
            PrintLog(prefix & strLine)
        End If

    End Sub

    Public Sub OnClear() Implements PWID.IQuaneVelLogEvents.onClear

    End Sub

    Sub New()
        Dim QuaneVelVersion As QuaneVelVersion
        Dim FileId As Integer

        QuaneVelVersion = New QuaneVelVersion

        ' The header is best effort: failures while loading version data or writing the file are
        ' skipped, and the sink is still registered below.
        On Error Resume Next
        LoadVersion(QuaneVelVersion, "")
        FileId = FreeFile()
        FileOpen(FileId, Application.StartupPath & "\QUANEVEL.LOG", OpenMode.Output)
        FileClose(FileId)
        PrintLog(Reflection.Assembly.GetExecutingAssembly.GetName.Name & QuaneVelVersion.version & " " & QuaneVelVersion.typ & " " & clsStringUtil.NextString(QuaneVelVersion.patch, vbNewLine) & " Version " & Trim(Str(APPMAJOR)) & "." & Trim(Str(APPMINOR)) & "." & Trim(Str(APPREVISION)))
        On Error GoTo 0

        'in Datenbank eintragen
        PWBOLog.AddEventSink(Me)


    End Sub

    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
        Dispose = False

        ' The sink is removed from PWBOLog only on the disposing path. The other path just reports
        ' success.
        If disposing Then
            Try
                Dispose = True
                If Not PWBOLog Is Nothing Then PWBOLog.RemoveEventSink(Me)
            Catch ex As Exception
                ShowExeption(ex)
            End Try
        Else
            Dispose = True
        End If

    End Function

End Class
