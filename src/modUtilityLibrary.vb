' Creates a MenuCommand, calls ToString once, then discards both.
Imports UtilityLibrary
Module modUtilityLibrary
    Public Sub Check()
        Dim md As New UtilityLibrary.Menus.MenuCommand
        Dim s As String = md.ToString()
        md = Nothing
    End Sub
End Module
