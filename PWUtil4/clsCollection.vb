''' <summary>
''' Keyed collection with 1-based positions, like the VB Collection, that answers Nothing (or
''' the caller's default) for a missing element instead of throwing.
''' </summary>
Public Class clsCollection
    Implements IEnumerable

    Private ReadOnly m_Items As New ArrayList
    Private ReadOnly m_Keys As New ArrayList
    Private ReadOnly m_SyncRoot As New Object

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Items.Count
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object
        Get
            Return m_SyncRoot
        End Get
    End Property

    ''' <summary>Adds item under key (optional, unique, case-insensitive) before or after an element
    ''' given by position or key. Returns False when the key exists or the anchor is missing.</summary>
    Public Function Add(ByVal item As Object, Optional ByVal key As String = Nothing, Optional ByVal before As Object = Nothing, Optional ByVal after As Object = Nothing) As Boolean
        If key IsNot Nothing AndAlso IndexOf(key) >= 0 Then Return False
        Dim pos As Integer = m_Items.Count
        If before IsNot Nothing Then
            pos = IndexOf(before)
            If pos < 0 Then Return False
        ElseIf after IsNot Nothing Then
            pos = IndexOf(after)
            If pos < 0 Then Return False
            pos += 1
        End If
        m_Items.Insert(pos, item)
        m_Keys.Insert(pos, key)
        Return True
    End Function

    ''' <summary>The element at a 1-based position or under a key; defaultvalue when missing.</summary>
    Public Function Item(ByVal index As Object, Optional ByVal defaultvalue As Object = Nothing) As Object
        Dim pos As Integer = IndexOf(index)
        If pos < 0 Then Return defaultvalue
        Return m_Items(pos)
    End Function

    Public Function Remove(ByVal index As Object) As Boolean
        Dim pos As Integer = IndexOf(index)
        If pos < 0 Then Return False
        m_Items.RemoveAt(pos)
        m_Keys.RemoveAt(pos)
        Return True
    End Function

    ''' <summary>The key at a 1-based position ("" when it has none).</summary>
    Public Function Key(ByVal index As Integer) As String
        If index < 1 OrElse index > m_Keys.Count Then Return ""
        Return CStr(m_Keys(index - 1))
    End Function

    Public Function Clone() As Object
        Dim col As New clsCollection
        col.m_Items.AddRange(m_Items)
        col.m_Keys.AddRange(m_Keys)
        Return col
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Items.Clone().GetEnumerator()
    End Function

    Private Function IndexOf(ByVal index As Object) As Integer
        If index Is Nothing Then Return -1
        If TypeOf index Is String Then
            Dim k As String = CStr(index)
            For i As Integer = 0 To m_Keys.Count - 1
                If m_Keys(i) IsNot Nothing AndAlso String.Compare(CStr(m_Keys(i)), k, True) = 0 Then Return i
            Next
            Return -1
        End If
        Dim pos As Integer = CInt(index) - 1
        If pos < 0 OrElse pos >= m_Items.Count Then Return -1
        Return pos
    End Function
End Class
