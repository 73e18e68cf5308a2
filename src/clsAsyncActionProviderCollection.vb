' Stores asynchronous action providers in a clsCollection under their descriptor id, for adding
' and removing by the host and for lookup through the collection interface.
Imports PWID
Imports PWUtil4

''' <summary>
''' Holds async action providers keyed by descriptor id. Every provider must also implement
''' IQuaneVelDescriptor, because the assignment to desc requires it.
''' </summary>
Public Class clsAsyncActionProviderCollection
    Inherits clsPWBase
    Implements IQuaneVelAsyncActionProviderCollection

    Private m_Col As clsCollection

    Public Sub New()
        m_Col = New clsCollection
    End Sub

    ''' <summary>
    ''' Always succeeds and only drops the inner collection; the providers themselves are not
    ''' disposed.
    ''' </summary>
    Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
        Dim ret As Boolean = False
        ret = True
        If ret Then
            m_Col = Nothing
            'Remove possible interface references
        End If

        Return ret

    End Function

    Friend Function Add(ByVal node As IQuaneVelAsyncActionProvider) As Boolean
        Dim desc As IQuaneVelDescriptor
        desc = node

        ' The descriptor id is the key, so Remove finds the entry by the same id.
        Return m_Col.Add(node, desc.id)
    End Function

    Friend Function Remove(ByVal node As IQuaneVelAsyncActionProvider) As Boolean
        Dim desc As IQuaneVelDescriptor
        desc = node
        Return m_Col.Remove(desc.id)
    End Function

    Public ReadOnly Property Count() As Integer Implements IQuaneVelAsyncActionProviderCollection.Count
        Get
            Return m_Col.Count
        End Get
    End Property

    ''' <summary>
    ''' A String index is matched by scanning for the provider whose descriptor id equals it, and
    ''' any other index is read as a 1-based position. An unknown id, or a position outside 1 to
    ''' Count, returns Nothing.
    ''' </summary>
    Public Function Item(ByVal index As Object) As IQuaneVelAsyncActionProvider Implements IQuaneVelAsyncActionProviderCollection.Item
        Dim ret As IQuaneVelAsyncActionProvider = Nothing
        Dim i As Integer
        If TypeOf index Is String Then
            For i = 1 To m_Col.Count
                If CType(m_Col.Item(i), IQuaneVelDescriptor).id = index Then
                    ret = m_Col.Item(i)
                    Exit For
                End If
            Next
        ElseIf index > 0 And index <= m_Col.Count Then
            ret = m_Col.Item(index)
        End If

        Return ret
    End Function

End Class
