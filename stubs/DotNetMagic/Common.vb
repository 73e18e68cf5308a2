' Stand-in for the Crownwood.DotNetMagic docking and tabbed-window library: a small
' replacement on Windows Forms with the members the program uses.
Namespace Crownwood.DotNetMagic.Common

    Public Enum VisualStyle
        IDE = 0
    End Enum

    Public Class CommandImage
    End Class

End Namespace
