''' <summary>
''' Holds a tool strip's saved name, tab alignment, row, position and visibility.
''' </summary>
Class clsProfileToolStrip


    Public UniqueName As String
    Public Alignment As System.Windows.Forms.TabAlignment
    Public Row As Integer
    Public Position As Integer
    Public Visibility As Boolean
End Class
