''' <summary>
''' The language manager. Each language is a file &lt;prefix&gt;&lt;TYPE&gt;.LNG in the program folder, in
''' INI form: section [Language] with Name, LCID and Helpfile, and one section per window or
''' purpose with its texts. The language given to the constructor is always there, as the first,
''' with or without a file. After a switch the registered objects are updated.
''' </summary>
Public Class clsLanguage

    ''' <summary>
    ''' One entry per language; Texts stays Nothing until SelectedTexts reads the file the first
    ''' time this language is selected.
    ''' </summary>
    Private Class LanguageDesc
        Public Type As String
        Public Name As String
        Public Lcid As Integer
        Public Helpfile As String
        Public File As String
        Public Texts As Dictionary(Of String, Dictionary(Of String, String))
    End Class

    ''' <summary>
    ''' Index 0 is always the constructor's language; m_Selected, SetLanguage and Name all index
    ''' into this list.
    ''' </summary>
    Private ReadOnly m_Languages As New List(Of LanguageDesc)
    Private ReadOnly m_Objects As New List(Of IPWLanguage)
    Private m_Selected As Integer = 0

    Public Sub New(ByVal app As clsQuaneVel, ByVal prefix As String, ByVal helpfile As String, ByVal type As String, ByVal name As String, ByVal lcid As Integer)
        Dim first As New LanguageDesc With {.Type = type, .Name = name, .Lcid = lcid, .Helpfile = helpfile}
        m_Languages.Add(first)
        ' Without the program folder only the constructor's language exists.
        If IO.Directory.Exists(app.Path) Then
            Dim files() As String = IO.Directory.GetFiles(app.Path)
            ' Sorting makes the order of the further languages, and so their indexes, follow the
            ' file names case-insensitively.
            Array.Sort(files, StringComparer.OrdinalIgnoreCase)
            For Each file As String In files
                Dim fname As String = IO.Path.GetFileName(file)
                If fname.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) AndAlso fname.EndsWith(".LNG", StringComparison.OrdinalIgnoreCase) Then
                    ' The type is the part between prefix and the 4 characters ".LNG",
                    ' upper-cased; with prefix "PW" the file "PWdeu.lng" gives "DEU".
                    Dim ftype As String = fname.Substring(prefix.Length, fname.Length - prefix.Length - 4).ToUpper()
                    ' A file of the constructor's type fills in the first entry instead of adding
                    ' one; other languages start with their type as name and no help file until
                    ' the header says otherwise.
                    Dim desc As LanguageDesc = If(String.Compare(ftype, type, True) = 0, first, New LanguageDesc With {.Type = ftype, .Name = ftype, .Helpfile = ""})
                    desc.File = file
                    Dim header As Dictionary(Of String, String) = clsInifile.ReadSection(file, "Language")
                    If header IsNot Nothing Then
                        If header.ContainsKey("Name") Then desc.Name = header("Name")
                        ' Val reads the leading number, so "1031" gives 1031 and non-numeric text
                        ' gives 0 instead of an exception.
                        If header.ContainsKey("LCID") Then desc.Lcid = CInt(Val(header("LCID")))
                        If header.ContainsKey("Helpfile") Then desc.Helpfile = header("Helpfile")
                    End If
                    If desc IsNot first Then m_Languages.Add(desc)
                End If
            Next
        End If
    End Sub

    ''' <summary>Registers obj for language switches and brings it to the selected language now.</summary>
    Public Sub Add(ByVal obj As IPWLanguage)
        ' An object registered twice stays in the list once, so each switch updates it once.
        If m_Objects.Contains(obj) Then Return
        m_Objects.Add(obj)
        ' The object takes over the selected texts at once instead of waiting for the next switch.
        obj.Update()
    End Sub

    Public Sub Remove(ByVal obj As IPWLanguage)
        m_Objects.Remove(obj)
    End Sub

    ''' <summary>Lets every registered object take over the selected language.</summary>
    Public Sub Update()
        ' ToArray copies the list, so an object may call Add or Remove during its Update without
        ' breaking the loop.
        For Each obj As IPWLanguage In m_Objects.ToArray()
            obj.Update()
        Next
    End Sub

    ''' <summary>The text of key in section of the selected language, else [default].</summary>
    Public Function GetString(ByVal section As String, ByVal key As String, ByVal [default] As String) As String
        Dim texts As Dictionary(Of String, Dictionary(Of String, String)) = SelectedTexts()
        Dim sectionTexts As Dictionary(Of String, String) = Nothing
        Dim value As String = Nothing
        ' Section and key lookups both ignore case; a null section or key goes straight to the
        ' default.
        If section IsNot Nothing AndAlso key IsNot Nothing AndAlso texts.TryGetValue(section, sectionTexts) AndAlso sectionTexts.TryGetValue(key, value) Then
            ' The two-character mark "\n" in a language file becomes a line break; a default is
            ' returned unchanged.
            Return value.Replace("\n", vbNewLine)
        End If
        Return [default]
    End Function

    ''' <summary>Selects a language by its type code (e.g. "ENG") or by its index; with update
    ''' the registered objects follow. False when there is no such language.</summary>
    Public Function SetLanguage(ByVal language As Object, ByVal update As Boolean) As Boolean
        Dim index As Integer = -1
        ' A numeric string such as "1" counts as an index, not as a type code.
        If TypeOf language Is String AndAlso Not IsNumeric(language) Then
            For i As Integer = 0 To m_Languages.Count - 1
                ' The loop does not stop at a match, so with two languages of the same type the
                ' later one is selected.
                If String.Compare(m_Languages(i).Type, CStr(language), True) = 0 Then index = i
            Next
        ElseIf language IsNot Nothing AndAlso IsNumeric(language) Then
            index = CInt(language)
        End If
        ' An unknown type or out-of-range index leaves the current selection as it is.
        If index < 0 OrElse index >= m_Languages.Count Then Return False
        m_Selected = index
        ' Without update the registered objects keep their texts until Update is called.
        If update Then Me.Update()
        Return True
    End Function

    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return m_Selected
        End Get
    End Property

    Public ReadOnly Property SelectedLCID() As Integer
        Get
            Return m_Languages(m_Selected).Lcid
        End Get
    End Property

    Public ReadOnly Property SelectedType() As String
        Get
            Return m_Languages(m_Selected).Type
        End Get
    End Property

    Public ReadOnly Property LanguageCount() As Integer
        Get
            Return m_Languages.Count
        End Get
    End Property

    Public Function GetLanguageLcid(ByVal index As Integer) As Integer
        ' An index outside the list gives LCID 0.
        If index < 0 OrElse index >= m_Languages.Count Then Return 0
        Return m_Languages(index).Lcid
    End Function

    Public ReadOnly Property Name(ByVal index As Short) As String
        Get
            ' An index outside the list gives "".
            If index < 0 OrElse index >= m_Languages.Count Then Return ""
            Return m_Languages(index).Name
        End Get
    End Property

    Public ReadOnly Property Helpfile() As String
        Get
            Return m_Languages(m_Selected).Helpfile
        End Get
    End Property

    ''' <summary>
    ''' Reads the selected language's file on its first selection and keeps its sections in
    ''' desc.Texts, so each file is read at most once per instance; a language without a file gets
    ''' an empty dictionary and every GetString returns its default.
    ''' </summary>
    Private Function SelectedTexts() As Dictionary(Of String, Dictionary(Of String, String))
        Dim desc As LanguageDesc = m_Languages(m_Selected)
        If desc.Texts Is Nothing Then
            desc.Texts = New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            If desc.File IsNot Nothing Then
                Dim current As Dictionary(Of String, String) = Nothing
                ' Language files are read as UTF-8, unlike the header that ReadSection reads in
                ' Encoding.Default.
                For Each raw As String In IO.File.ReadAllLines(desc.File, System.Text.Encoding.UTF8)
                    Dim line As String = raw.Trim()
                    If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                        Dim section As String = line.Substring(1, line.Length - 2)
                        ' A section that appears again extends the dictionary made for its first
                        ' occurrence.
                        If Not desc.Texts.TryGetValue(section, current) Then
                            current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                            desc.Texts(section) = current
                        End If
                    ElseIf current IsNot Nothing AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                        Dim pos As Integer = line.IndexOf("="c)
                        ' The line splits at its first "=", and a repeated key overwrites the
                        ' earlier value.
                        current(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
                    End If
                Next
            End If
        End If
        Return desc.Texts
    End Function
End Class

''' <summary>
''' Translates a window and its controls: each named control's text is looked up in the
''' section named like the window, under the control's name; the texts the designer set are
''' the defaults. Controls tagged "NOLANG" keep their text.
''' </summary>
Public Class clsControlLanguageHelper
    Implements IDisposable

    Private m_Language As clsLanguage
    Private m_Control As Control
    Private m_ToolTip As ToolTip
    ''' <summary>
    ''' Holds each target's designer text from its first translation, so later switches look up with
    ''' that text as default rather than an already translated one; tooltips are held under a
    ''' (control, "ToolTip") pair.
    ''' </summary>
    Private ReadOnly m_Defaults As New Dictionary(Of Object, String)

    Public Sub New(ByVal language As clsLanguage, ByVal ctrl As Control, Optional ByVal tooltip As ToolTip = Nothing)
        m_Language = language
        m_Control = ctrl
        m_ToolTip = tooltip
    End Sub

    ''' <summary>The text of key in this window's section, else [default].</summary>
    Public Function GetString(ByVal key As String, Optional ByVal [default] As String = "") As String
        ' The window's Name serves as the section name for every key.
        Return m_Language.GetString(m_Control.Name, key, [default])
    End Function

    Public Sub Update()
        ' After Dispose m_Control is Nothing, so Update does nothing.
        If m_Control Is Nothing Then Return
        ' The window's own text sits under the key "Caption".
        Translate(m_Control, "Caption", m_Control)
        UpdateChildren(m_Control)
    End Sub

    Private Sub UpdateChildren(ByVal parent As Control)
        For Each child As Control In parent.Controls
            ' ToolStrip items are not in Controls, so their texts are walked separately through
            ' Items.
            If TypeOf child Is ToolStrip Then
                UpdateItems(CType(child, ToolStrip).Items)
            End If
            Translate(child, child.Name, child)
            ' Only named controls that already carry a tooltip get one translated, under the key
            ' "<name>.ToolTip".
            If m_ToolTip IsNot Nothing AndAlso child.Name <> "" AndAlso m_ToolTip.GetToolTip(child) <> "" Then
                ' KeyValuePair is a structure compared by its fields, so the same control gives an
                ' equal key on every pass.
                Dim key As Object = New KeyValuePair(Of Control, String)(child, "ToolTip")
                If Not m_Defaults.ContainsKey(key) Then m_Defaults(key) = m_ToolTip.GetToolTip(child)
                m_ToolTip.SetToolTip(child, GetString(child.Name & ".ToolTip", m_Defaults(key)))
            End If
            ' The recursion reaches controls nested in panels, group boxes and other containers.
            UpdateChildren(child)
        Next
    End Sub

    Private Sub UpdateItems(ByVal items As ToolStripItemCollection)
        For Each item As ToolStripItem In items
            Translate(item, item.Name, item)
            ' Drop-down items recurse, so menu entries at any depth are translated.
            If TypeOf item Is ToolStripDropDownItem Then UpdateItems(CType(item, ToolStripDropDownItem).DropDownItems)
        Next
    End Sub

    Private Sub Translate(ByVal target As Object, ByVal key As String, ByVal tagged As Object)
        ' Unnamed controls and items are skipped, since their key would be empty.
        If key Is Nothing OrElse key = "" Then Return
        Dim tag As Object = tagged.Tag
        If TypeOf tag Is String AndAlso CStr(tag) = "NOLANG" Then Return
        ' Text is read late-bound because target is Object, which lets the same code serve Control
        ' and ToolStripItem.
        If Not m_Defaults.ContainsKey(target) Then m_Defaults(target) = CStr(target.Text)
        Dim text As String = GetString(key, m_Defaults(target))
        ' Text is written only when the looked-up text differs from the current one.
        If CStr(target.Text) <> text Then target.Text = text
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Defaults.Clear()
        m_Control = Nothing
        m_ToolTip = Nothing
    End Sub
End Class
