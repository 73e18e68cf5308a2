Public Class clsTempFile
  Inherits PWUtil4.clsPWBase

  Private FileCol As New Collection

  Public Sub Add(ByVal file As String)
    Dim fileno As Short
    ' The uppercased path is the key, so a file added twice or in different case is stored once;
    ' the path is kept as given, for deleting it. The duplicate-key error is ignored.
    On Error Resume Next
    FileCol.Add(file, UCase(file))
    On Error GoTo 0
  End Sub
    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
        Dim fileno As Short
        Dim disposed As Boolean = False
        If disposing Then
            Try
                With FileCol
                    ' A delete that fails is shown and the loop goes on with the next file.
                    For fileno = 1 To .Count
                        Try
                            Kill(CStr(.Item(fileno)))
                        Catch exp As Exception
                            ShowExeption(exp)
                        End Try
                    Next
                End With
                disposed = True
            Catch exp As Exception
                ShowExeption(exp)
            End Try
        Else
            disposed = True
        End If

        If disposed Then
            FileCol = Nothing
        End If

        Dispose = disposed
    End Function

End Class
