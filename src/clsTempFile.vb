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
                    ' The first delete that fails stops the loop and keeps the collection.
                    For fileno = 1 To .Count
                        Kill(CStr(.Item(fileno)))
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
