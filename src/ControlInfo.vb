' Holds the docking and placement settings of one dialog, read from HKEY_LOCAL_MACHINE by
' Evaluate. The constructors only preset dockability and dock state, so the size, position and
' resizable flag keep their defaults until Evaluate runs.
Option Strict On
Option Explicit On

Imports Microsoft.Win32

Imports Crownwood.DotNetMagic.Docking
Imports PWUtil4
Imports PWUtil4.clsStringUtil

Friend Class ControlInfo

    Private m_SizableBorder As Boolean = False

    Public IsDockable As Boolean
    Public DockState As State
    Public IsAutoHidden As Boolean
    Public Height, Width, Left, Top As Integer

    Public Sub New(ByVal dockable As Boolean)
        IsDockable = dockable
        DockState = State.DockLeft
        IsAutoHidden = False
    End Sub

    Public Sub New(ByVal dockable As Boolean, ByVal state As State)
        IsDockable = dockable
        DockState = state
        IsAutoHidden = False
    End Sub

    Public Sub Evaluate(ByVal mainsection As String, _
                        ByVal subsection As String)

        Dim regValue As Integer, ret As String, parameter As String, arg As String

        regValue = CInt(clsRegistry.GetRegValue(Registry.LocalMachine, mainsection, subsection, _
                                           "Dockable", 0))
        IsDockable = (regValue = 1)

        ' Position holds WIDTHxHEIGHT+LEFT+TOP;DOCKSTATE;AUTOHIDE. Each NextString call takes the
        ' text before the given separator, so parameter shrinks field by field, and whatever is
        ' left after the dock state decides IsAutoHidden. For 300x200+10+20;2;1 this gives width
        ' 300, height 200, left 10, top 20, dock state 2 and auto-hidden.
        If IsDockable Then
            parameter = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, mainsection, subsection, _
                                                     "Position", "200x200+200+200;0"))
            arg = "x"
            ret = NextString(parameter, arg, "")
            ' Val yields 0 for text that does not start with a number, so a malformed field
            ' becomes 0 instead of raising an error.
            Width = CInt(Val(ret))

            arg = "+"
            ret = NextString(parameter, arg, "")
            Height = CInt(Val(ret))

            arg = "+"
            ret = NextString(parameter, arg, "")
            Left = CInt(Val(ret))

            arg = ";"
            ret = NextString(parameter, arg, "")
            Top = CInt(Val(ret))

            arg = ";"
            ret = NextString(parameter, arg, "")
            DockState = CType(CInt(Val(ret)), State)
            IsAutoHidden = (parameter = "1")
        End If

        'Ermitteln ob Resizable Border des Dialogs aktiviert
        regValue = CInt(clsRegistry.GetRegValue(Registry.LocalMachine, mainsection, subsection, _
                                           "Resizable", 0))
        m_SizableBorder = (regValue = 1)
    End Sub

    Public ReadOnly Property SizableBorder() As Boolean
        Get
            Return m_SizableBorder
        End Get
    End Property


End Class
