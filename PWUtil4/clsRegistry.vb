Imports Microsoft.Win32

''' <summary>
''' Registry access by base path, section and value name. Path segments are joined with one
''' backslash whatever the callers put at their ends. The *SettingExt functions keep the user's
''' settings under HKEY_CURRENT_USER\path\section.
''' </summary>
Public Class clsRegistry

    ''' <summary>
    ''' Splits every part at "\" and drops empty segments, so doubled, leading or trailing
    ''' backslashes vanish: ("Software\A\", "\Sec") gives "Software\A\Sec"; null parts are skipped
    ''' and all-empty input gives "".
    ''' </summary>
    Private Shared Function JoinPath(ByVal ParamArray parts() As String) As String
        Dim result As String = ""
        For Each part As String In parts
            If part Is Nothing Then Continue For
            For Each segment As String In part.Split("\"c)
                If segment <> "" Then
                    If result <> "" Then result &= "\"
                    result &= segment
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>Value valuename of hkey\basepath\section ("" = default value); defaultvalue when
    ''' the key or value is missing.</summary>
    Public Shared Function GetRegValue(ByVal hkey As RegistryKey, ByVal basepath As String, ByVal section As String, ByVal valuename As String, ByVal defaultvalue As Object) As Object
        Try
            ' OpenSubKey without a second argument opens read-only; Using closes the key on every
            ' return.
            Using key As RegistryKey = hkey.OpenSubKey(JoinPath(basepath, section))
                If key Is Nothing Then Return defaultvalue
                ' GetValue returns defaultvalue when the value name does not exist.
                Return key.GetValue(valuename, defaultvalue)
            End Using
        Catch ex As Exception
            ' Errors such as denied access also yield the default.
            Return defaultvalue
        End Try
    End Function

    Public Shared Function SetRegValue(ByVal hkey As RegistryKey, ByVal basepath As String, ByVal section As String, ByVal valuename As String, ByVal value As Object) As Boolean
        Try
            ' CreateSubKey creates every missing key along the path and opens the last one for
            ' writing.
            Using key As RegistryKey = hkey.CreateSubKey(JoinPath(basepath, section))
                ' The registry type follows the .NET type of value, e.g. String as REG_SZ and
                ' Integer as REG_DWORD.
                key.SetValue(valuename, value)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function DeleteRegValue(ByVal hkey As RegistryKey, ByVal basepath As String, ByVal section As String, ByVal valuename As String) As Boolean
        Try
            ' True opens the key writable, which DeleteValue needs.
            Using key As RegistryKey = hkey.OpenSubKey(JoinPath(basepath, section), True)
                If key Is Nothing Then Return False
                ' False suppresses the exception for a missing value, so a value that was never
                ' there still gives True.
                key.DeleteValue(valuename, False)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Names of the subkeys of hkey\basepath; Nothing when the key is missing.</summary>
    Public Shared Function EnumerateSections(ByVal hkey As RegistryKey, ByVal basepath As String) As Collection
        Try
            Using key As RegistryKey = hkey.OpenSubKey(JoinPath(basepath))
                If key Is Nothing Then Return Nothing
                ' The VB Collection returned here counts from 1.
                Dim col As New Collection
                For Each name As String In key.GetSubKeyNames()
                    col.Add(name)
                Next
                Return col
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetSettingExt(ByVal path As String, ByVal section As String, ByVal key As String, Optional ByVal [default] As String = "") As String
        ' Nothing as default tells a missing value apart from a stored empty string, which comes
        ' back as "".
        Dim value As Object = GetRegValue(Registry.CurrentUser, path, section, key, Nothing)
        If value Is Nothing Then Return [default]
        ' CStr turns numeric values such as DWORDs into text.
        Return CStr(value)
    End Function

    Public Shared Sub SaveSettingExt(ByVal path As String, ByVal section As String, ByVal key As String, ByVal value As String)
        ' The success flag of SetRegValue is not passed on to the caller.
        SetRegValue(Registry.CurrentUser, path, section, key, value)
    End Sub
End Class
