' Splits a dotted version string into major, minor and revision numbers and checks other version
' strings against it by major and minor only; revision is never compared.
Option Strict On

Public Class clsVersion
    Private m_Major As Integer = 0
    Private m_Minor As Integer = 0
    Private m_Revision As Integer = 0
    ''' <summary>
    ''' Each part is read with Val, so "2.5.7" gives 2, 5 and 7, and a non-numeric part gives 0.
    ''' </summary>
    Public Sub New(ByVal Version As String)
        m_Major = CInt(Val(PWUtil4.clsStringUtil.NextString(Version, ".", "", False)))
        m_Minor = CInt(Val(PWUtil4.clsStringUtil.NextString(Version, ".", "", False)))
        m_Revision = CInt(Val(Version))
    End Sub

    ''' <summary>
    ''' Needs the same major and a minor no higher: against 2.5, "2.3" is True, while "2.6" and
    ''' "3.0" are False.
    ''' </summary>
    Public Function IsSupported(ByVal Version As String) As Boolean
        Dim AVersion As New clsVersion(Version)
        Return ((AVersion.Major = Major) And (AVersion.Minor <= Minor))
    End Function

    ''' <summary>
    ''' The opposite minor test: against 2.5, "2.6" is True and "2.3" is False.
    ''' </summary>
    Public Function IsSupportable(ByVal Version As String) As Boolean
        Dim AVersion As New clsVersion(Version)
        Return ((AVersion.Major = Major) And (AVersion.Minor >= Minor))
    End Function

    Public ReadOnly Property Major() As Integer
        Get
            Return m_Major
        End Get
    End Property

    Public ReadOnly Property Minor() As Integer
        Get
            Return m_Minor
        End Get
    End Property

    Public ReadOnly Property Revision() As Integer
        Get
            Return m_Revision
        End Get
    End Property
End Class
