Public Class clsTempFile
  Inherits PWUtil4.clsPWBase

  Private FileCol As New Collection

  Public Sub Add(ByVal file As String)
    Dim fileno As Short
    ' Paths are uppercased and used as their own key, so a file added twice or in different case
    ' is stored once. The duplicate-key error is ignored.
    file = UCase(file)
    On Error Resume Next
    FileCol.Add(file, file)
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
