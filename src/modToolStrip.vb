' Helpers for tool strips. One builds a key from an id, a menu type and extra text. The other
' picks the profile strips of a single alignment and row and returns them sorted by position.
Option Explicit On

Friend Module modToolStrip

#Region "General Functions"

    Public Function BuildUniqueName(ByVal id As String, ByVal typ As PWID.QuaneVelEnumMenuTyp, ByVal typinfo As String) As String
        ' The enum's numeric value is joined between the two strings with no separator. For
        ' example, id "A", a typ whose value is 2 and typinfo "x" give "A2x".
        Return id & CInt(typ) & typinfo
    End Function

    Public Function GetOrderedProfileStripsForRow(ByVal alignment As System.Windows.Forms.TabAlignment, ByVal row As Integer, _
        ByVal profileStrips() As clsProfileToolStrip, ByRef foundStrips() As clsProfileToolStrip) As Boolean

        ' SortedList keeps its keys in ascending order, so its Values come out sorted by position.
        Dim sortedList As New System.Collections.SortedList
        Dim profileStrip As clsProfileToolStrip

        Dim position As Integer

        For Each profileStrip In profileStrips
            If profileStrip.Alignment = alignment And profileStrip.Row = row Then

                'since python profiles start with 9999 for toolstips and every following window, increase the
                'ordering value until it is not found
                position = profileStrip.Position
                ' A taken position is bumped upward until a free key is found. For example, strips
                ' with positions 5, 5 and 6, in that input order, are stored under 5, 6 and 7.
                ' Only the key changes; profileStrip.Position itself is untouched.
                While True
                    If sortedList.ContainsKey(position) = False Then
                        sortedList.Add(position, profileStrip)
                        Exit While
                    End If
                    position += 1
                End While

            End If
        Next profileStrip

        ' With no matching strip the array is redimensioned to -1, giving an empty array, and the
        ' function returns False. The caller's array is replaced in every case.
        ReDim foundStrips(sortedList.Count - 1)
        sortedList.Values.CopyTo(foundStrips, 0)

        Return foundStrips.Length > 0

    End Function

#End Region

End Module
