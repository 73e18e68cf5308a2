''' <summary>File name helpers; both "\" and "/" count as folder separators.</summary>
Public Class clsFile

    ''' <summary>
    ''' Both separators are accepted on input, so names built with either form split the same way in
    ''' StripPath, GetPath and AddDirSep.
    ''' </summary>
    Private Shared ReadOnly Separators() As Char = {"\"c, "/"c}

    ''' <summary>
    ''' Turns every "\" and "/" into the platform separator just before a name reaches the file
    ''' system; the other helpers keep names as given, so "a/b\c.txt" becomes "a\b\c.txt" on Windows
    ''' only here.
    ''' </summary>
    Private Shared Function Native(ByVal name As String) As String
        Return name.Replace("\"c, IO.Path.DirectorySeparatorChar).Replace("/"c, IO.Path.DirectorySeparatorChar)
    End Function

    Public Shared Function FileExist(ByVal name As String) As Boolean
        ' A null or empty name answers False without touching the file system.
        If name Is Nothing OrElse name = "" Then Return False
        Return IO.File.Exists(Native(name))
    End Function

    ''' <summary>The file name without its folder.</summary>
    Public Shared Function StripPath(ByVal name As String) As String
        If name Is Nothing Then Return ""
        ' LastIndexOfAny gives -1 when there is no separator, so the +1 starts the substring at 0
        ' and the whole name comes back; "dir/sub\f.txt" gives "f.txt".
        Return name.Substring(name.LastIndexOfAny(Separators) + 1)
    End Function

    ''' <summary>The folder of a file name, with its closing separator.</summary>
    Public Shared Function GetPath(ByVal name As String) As String
        If name Is Nothing Then Return ""
        ' The same +1 keeps the closing separator in the result; without a separator the length is
        ' 0 and "" comes back, e.g. "dir/f.txt" gives "dir/" and "f.txt" gives "".
        Return name.Substring(0, name.LastIndexOfAny(Separators) + 1)
    End Function

    ''' <summary>The extension without the dot.</summary>
    Public Shared Function GetExtension(ByVal name As String) As String
        Dim file As String = StripPath(name)
        ' The dot is searched in the name without its folder, so a dot in a folder such as
        ' "v1.2/readme" does not count; "archive.tar.gz" gives "gz".
        Dim pos As Integer = file.LastIndexOf("."c)
        If pos < 0 Then Return ""
        Return file.Substring(pos + 1)
    End Function

    Public Shared Sub ExtKill(ByVal name As String)
        ' Any exception from the delete is caught and dropped, so the caller cannot tell whether
        ' the file went away.
        Try
            IO.File.Delete(Native(name))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Ensures that the last sign of path is a folder separator.</summary>
    Public Shared Sub AddDirSep(ByRef path As String)
        If path Is Nothing Then path = ""
        ' Starting IndexOfAny at Length - 1 tests only the last character; an empty path becomes
        ' just the platform separator, and the ByRef argument changes the caller's variable.
        If path = "" OrElse path.IndexOfAny(Separators, path.Length - 1) < 0 Then path &= IO.Path.DirectorySeparatorChar
    End Sub

    Public Shared Function ExtFileCopy(ByVal source As String, ByVal destination As String) As Boolean
        Try
            ' The third argument True overwrites an existing destination file.
            IO.File.Copy(Native(source), Native(destination), True)
            Return True
        Catch ex As Exception
            ' Every failure, such as a missing source or a denied folder, is reported as False
            ' instead of an exception.
            Return False
        End Try
    End Function

    ''' <summary>A new file name with extension in path (the temporary folder when path is "").</summary>
    Public Shared Function TempFile(ByVal path As String, ByVal extension As String) As String
        ' A null or empty path falls back to the system temporary folder, which AddDirSep then
        ' closes with a separator.
        If path Is Nothing OrElse path = "" Then path = IO.Path.GetTempPath()
        AddDirSep(path)
        ' The dot is added only when missing, so "xml" and ".xml" give the same suffix; an empty
        ' extension leaves the name without one.
        If extension <> "" AndAlso Not extension.StartsWith(".") Then extension = "." & extension
        ' Format "N" writes a fresh GUID as 32 hex digits without hyphens or braces.
        Return path & Guid.NewGuid().ToString("N") & extension
    End Function
End Class

Public Class clsGuid
    Public Shared Function GetGuid() As String
        ' Format "B" puts the GUID in braces with hyphens; ToUpper capitalises its hex letters.
        Return Guid.NewGuid().ToString("B").ToUpper()
    End Function
End Class

''' <summary>Measures the time since it was made; ToString gives it.</summary>
Public Class clsTimeMeasure
    ''' <summary>
    ''' StartNew starts timing at construction, so ToString reports the time since the object was
    ''' made.
    ''' </summary>
    Private ReadOnly m_Watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()

    Public Overrides Function ToString() As String
        Return m_Watch.ElapsedMilliseconds.ToString() & " ms"
    End Function
End Class

Public Class clsCheckbox
    Public Shared Sub SetCheckbox(ByVal chk As CheckBox, ByVal value As Short)
        ' Any nonzero value checks the box, negative ones such as -1 included.
        chk.Checked = (value <> 0)
    End Sub

    Public Shared Function GetCheckbox(ByVal chk As CheckBox, ByVal checkedValue As Integer, ByVal uncheckedValue As Integer) As Integer
        If chk.Checked Then Return checkedValue
        Return uncheckedValue
    End Function
End Class

''' <summary>List box entries that carry a number and an id beside their text.</summary>
Public Class clsListBox
    ''' <summary>
    ''' The ListBox shows ListItem.ToString, which is Text, while ItemData and Id travel unseen with
    ''' the entry.
    ''' </summary>
    Private Class ListItem
        Public Text As String
        Public ItemData As Integer
        Public Id As String
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Public Shared Sub AddListItem(ByVal lst As ListBox, ByVal text As String, ByVal itemdata As Integer, ByVal id As String)
        lst.Items.Add(New ListItem With {.Text = text, .ItemData = itemdata, .Id = id})
    End Sub

    ''' <summary>The number of the selected entry (-1 when none) and its id in id.</summary>
    Public Shared Function GetListItemData(ByVal lst As ListBox, ByRef id As String) As Integer
        ' TryCast gives Nothing both when nothing is selected and when the entry was not added by
        ' AddListItem; both cases answer -1 and "".
        Dim item As ListItem = TryCast(lst.SelectedItem, ListItem)
        If item Is Nothing Then
            id = ""
            Return -1
        End If
        id = item.Id
        Return item.ItemData
    End Function
End Class

''' <summary>Reads INI files: [section] and key=value lines.</summary>
Public Class clsInifile
    Public Shared Function GetSettingIni(ByVal file As String, ByVal section As String, ByVal key As String, ByVal [default] As String) As String
        Dim values As Dictionary(Of String, String) = ReadSection(file, section)
        Dim value As String = Nothing
        ' The key lookup ignores case because ReadSection builds its dictionary with
        ' OrdinalIgnoreCase; a missing file or section also gives the default.
        If values IsNot Nothing AndAlso values.TryGetValue(key, value) Then Return value
        Return [default]
    End Function

    ''' <summary>The keys and values of one section (Nothing when file or section is missing).</summary>
    Friend Shared Function ReadSection(ByVal file As String, ByVal section As String) As Dictionary(Of String, String)
        If Not clsFile.FileExist(file) Then Return Nothing
        Dim result As Dictionary(Of String, String) = Nothing
        Dim current As String = Nothing
        ' Lines are read in Encoding.Default, and only "\" is turned into the platform separator
        ' before the read.
        For Each raw As String In IO.File.ReadAllLines(file.Replace("\"c, IO.Path.DirectorySeparatorChar), System.Text.Encoding.Default)
            Dim line As String = raw.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                current = line.Substring(1, line.Length - 2)
                ' Only the first matching header creates the dictionary; a section that appears
                ' again adds to the same dictionary, later keys overwriting earlier ones.
                If String.Compare(current, section, True) = 0 AndAlso result Is Nothing Then
                    result = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                End If
            ElseIf current IsNot Nothing AndAlso String.Compare(current, section, True) = 0 AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                Dim pos As Integer = line.IndexOf("="c)
                ' The line splits at its first "=", so "a=b=c" stores key "a" with value "b=c".
                result(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
            End If
        Next
        ' Nothing when the section never appears, even though the file exists.
        Return result
    End Function
End Class
