Imports Crownwood.DotNetMagic.Common

''' <summary>
''' Needed to check if the DotNetMagic dll is available
''' </summary>
''' <remarks></remarks>
Module modMagicLibrary
    Public Sub Check()
        ' Creating a DotNetMagic type forces its assembly to load. A missing or unloadable
        ' assembly throws here, and Main reports it.
        Dim cimage As New CommandImage()
        Dim s As String

        s = cimage.ToString

        cimage = Nothing
    End Sub
End Module
