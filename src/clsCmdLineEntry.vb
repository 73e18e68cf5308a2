' Name and value pair for one command-line switch, set once in the constructor and created by
' clsCmdLine when parsing and when an entry is replaced.
Option Strict Off
Option Explicit On

Friend Class clsCmdLineEntry

    Private m_Name As String = ""
    Private m_Value As String = ""

    Friend ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    Friend ReadOnly Property Value() As String
        Get
            Return m_Value
        End Get
    End Property

    Public Sub New(ByVal name As String, _
                   ByVal value As String)

        m_Name = name
        m_Value = value
    End Sub

End Class
