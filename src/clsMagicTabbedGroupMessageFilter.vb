' Intercepts key-down messages before they are dispatched and turns Ctrl+Tab into tab switching on
' the wrapped TabbedGroups control. The constructor stores that control, PreFilterMessage checks
' it on every message, and Dispose drops the reference. Switching happens only while the control
' contains focus, so Ctrl+Tab elsewhere passes through untouched.
Imports System.Diagnostics.Debug
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Crownwood.DotNetMagic.Controls
Imports Crownwood.DotNetMagic.Common

Public Class clsMagicTabbedGroupMessageFilter
    Implements IDisposable
    Implements IMessageFilter

    'api declarations to retrieve current keyboard and mouse status
    <DllImport("USER32.DLL", EntryPoint:="GetKeyState")> Private Shared Function GetKeyState(ByVal nVirtKey As Integer) As Short
    End Function
    Const WM_KEYDOWN As Integer = &H100
    Const VK_MENU As Long = &H12
    Const VK_SHIFT As Long = &H10
    Const VK_CONTROL As Long = &H11
    Const VK_CAPITAL As Long = &H14
    Private m_TabControl As TabbedGroups

    Public Sub New(ByVal tabctrl As TabbedGroups)
        m_TabControl = tabctrl


    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Free managed resources
        End If

        ' Free unmanaged resources
        Me.m_TabControl = Nothing
    End Sub

    Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
        Dim Key As Keys
        Dim KeyData As IntPtr
        Dim ReturnValue As Boolean = False

        Select Case m.Msg
            Case WM_KEYDOWN

                KeyData = m.WParam() 'get the wparam of the message, which contains keydown info
                ' The low 16 bits of WParam carry the virtual-key code, so masking with &HFFFF
                ' leaves 9 for Tab, which equals Keys.Tab.
                Key = (KeyData.ToInt32() And &HFFFF)
                Select Case Key
                    Case Keys.Tab
                        ' GetKeyState returns a negative Short when the high bit is set, meaning
                        ' Ctrl was held when this message was queued.
                        If (GetKeyState(VK_CONTROL) < 0) Then
                            ' CTRL+Tab is down
                            If Me.m_TabControl.ContainsFocus Then

                                ' Holding Shift as well reverses the direction, so Ctrl+Shift+Tab
                                ' selects the previous tab.
                                If (GetKeyState(VK_SHIFT) < 0) Then
                                    Me.m_TabControl.SelectPreviousTab()
                                Else
                                    Me.m_TabControl.SelectNextTab()
                                End If

                                ' Returning True swallows the message so the focused control never
                                ' also handles the Tab.
                                ReturnValue = True

                            End If
                        End If

                End Select
        End Select

        Return ReturnValue
    End Function

End Class
