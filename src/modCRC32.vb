''' <summary>
''' Computes the standard reflected CRC-32 over a string's character codes, using a 256-entry lookup
''' table built once on first use. GetCrc32 builds the table, feeds each character through AddCrc32
''' starting from the given register value, and inverts the result in GetCrc32Long.
''' </summary>
Friend Module modCRC32
    Private Crc32Table(255) As Long
    Private m_Initialized As Boolean
    
    ' Initialize
    Private Sub InitCrc32()
        Dim Crc1 As Integer
        Dim Bit As Integer
        Dim I As Integer
        Dim CrcConstant As Integer
        Dim LSRCrc1 As Integer

        If m_Initialized Then Exit Sub
        On Error Resume Next

        ' Polynomwert
        CrcConstant = &HEDB88320

        ' Fill lookup table
        For I = 0 To 255
            Crc1 = I

            For Bit = 0 To 7
                ' Integer \ 2 keeps the sign, so the low bit is cleared first and the top bit
                ' masked afterwards; together this gives a logical right shift by one.
                LSRCrc1 = Crc1 And &HFFFFFFFE
                LSRCrc1 = LSRCrc1 \ 2
                LSRCrc1 = LSRCrc1 And &H7FFFFFFF

                If (Crc1 And &H1) Then
                    Crc1 = LSRCrc1 Xor CrcConstant
                Else
                    Crc1 = LSRCrc1
                End If
            Next Bit

            Crc32Table(I) = Crc1
        Next I
        m_Initialized = True
    End Sub
    
    'Add Characters to Crc32
    Private Function AddCrc32(ByVal Item As String, ByVal Crc32 As Integer) As Integer
        Dim Key As Byte
        Dim LsrCrc32 As Integer
        Dim Index As Integer
        Dim Tmp As Integer
        Dim I As Integer
        On Error Resume Next
        For I = 1 To Len(Item)
            Key = Asc(Mid(Item, I, 1))

            ' Same technique for a logical right shift by eight bits; the low byte XORed with the
            ' character then selects the table entry.
            LsrCrc32 = (Crc32 And &HFFFFFF00)
            LsrCrc32 = LsrCrc32 \ 256

            LsrCrc32 = LsrCrc32 And &HFFFFFF

            Index = Crc32 And &HFF

            Index = Index Xor Key

            Tmp = CInt(Crc32Table(Index))
            Crc32 = LsrCrc32 Xor Tmp
        Next I
        AddCrc32 = Crc32
    End Function
    
    ' End calculation
    Private Function GetCrc32Long(ByVal Crc32 As Integer) As Integer
        On Error Resume Next
        ' With the default start value an empty string returns 0, because all-ones XOR all-ones is
        ' zero.
        GetCrc32Long = (Crc32 Xor &HFFFFFFFF)
    End Function
    
    ' Calculate Crc32 as integer type
    Public Function GetCrc32(ByVal crcText As String, Optional ByVal startvalue As Integer = &HFFFFFFFF) As Integer
        Dim lCrc32 As Integer
        On Error Resume Next

        InitCrc32()
        lCrc32 = startvalue
        lCrc32 = AddCrc32(crcText, lCrc32)
        GetCrc32 = GetCrc32Long(lCrc32)
    End Function

End Module
