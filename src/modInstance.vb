' Brings an already running copy of the program to the front and passes it text through the Win32
' WM_COPYDATA message. GetRunningInstance finds another process with the same name and executable
' file name. SwitchToProcessInstance passes that process's main window handle to
' SwitchToWindowInstance, which restores and raises the window and forwards any command line with
' SendDataToWindow. SendDataToWindow puts the string in unmanaged memory described by
' CopyDataStruct, and the structure's Dispose frees it after the send returns.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Diagnostics
Imports PWUtil4
Imports PWID

Module modInstance

    ''' <summary>
    ''' Win32 value of WM_COPYDATA; the receiving window gets a pointer to a CopyDataStruct in
    ''' lParam.
    ''' </summary>
    Private Const WM_COPYDATA As Integer = 74
    ''' <summary>
    ''' ShowWindow command that brings a minimised window back to its previous size and position.
    ''' </summary>
    Private Const SW_RESTORE As Integer = 9

    <DllImport("USER32.DLL", EntryPoint:="IsIconic")> _
    Private Function IsIconic(ByVal hWnd As IntPtr) As Integer
    End Function

    <DllImport("USER32.DLL", EntryPoint:="ShowWindow")> _
    Private Function ShowWindow(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Integer
    End Function

    <DllImport("USER32.DLL", EntryPoint:="SetForegroundWindow")> _
    Private Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer
    End Function

    <DllImport("kernel32.dll", EntryPoint:="LocalFree")> _
    Private Function LocalFree(ByVal p As IntPtr) As IntPtr
    End Function

    <DllImport("kernel32.dll", EntryPoint:="LocalAlloc")> _
    Private Function LocalAlloc(ByVal flag As Integer, ByVal size As Integer) As IntPtr
    End Function

    <DllImport("USER32.DLL", EntryPoint:="SendMessage")> _
    Private Function SendMessage(ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByRef lParam As CopyDataStruct) As Integer
    End Function

    ''' <summary>
    ''' Hands data to the window hwnd with WM_COPYDATA; True when it was delivered.
    ''' </summary>
    Public Function SendDataToWindow(ByVal hwnd As IntPtr, ByVal data As String) As Boolean
        Dim cds As New CopyDataStruct
        Try
            ' Unicode gives UTF-16 with two bytes per character, and the appended null ends the
            ' string for the receiver; "ab" becomes 3 characters, so cbData is 6.
            Dim bytes() As Byte = System.Text.Encoding.Unicode.GetBytes(data & ControlChars.NullChar)
            cds.dwData = IntPtr.Zero
            cds.cbData = bytes.Length
            ' &H40 is LMEM_ZEROINIT, so the block starts zeroed; cds owns it until Dispose in
            ' Finally.
            cds.lpData = LocalAlloc(&H40, bytes.Length)
            Marshal.Copy(bytes, 0, cds.lpData, bytes.Length)
            ' SendMessage returns only after the target window has handled the message, so the
            ' block can be freed afterwards. Its return value is not checked: True means only that
            ' no exception was raised.
            SendMessage(hwnd, WM_COPYDATA, IntPtr.Zero, cds)
            Return True
        Catch ex As Exception
            Return False
        Finally
            cds.Dispose()
        End Try
    End Function

    ''---------------------------------------------------------
    '' data block for WM_COPYDATA
    ''---------------------------------------------------------
    Public Structure CopyDataStruct
        Implements IDisposable

        ''' <summary>
        ''' Field order follows the Win32 COPYDATASTRUCT, because the structure is passed by
        ''' reference as lParam.
        ''' </summary>
        Public dwData As IntPtr
        Public cbData As Integer
        Public lpData As IntPtr

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The pointer is reset after freeing, so a second Dispose does nothing; a copy of the
            ' structure made earlier would still hold the old pointer.
            If lpData.ToInt32 <> IntPtr.Zero.ToInt32 Then
                LocalFree(lpData)
                lpData = IntPtr.Zero
            End If
        End Sub
    End Structure

    ''---------------------------------------------------------
    '' getting and trying to turn to running instance
    ''---------------------------------------------------------
    Public Function GetRunningInstance() As Process

        Dim proc As Process = Nothing
        Dim mpr As Process
        Dim currentproc As Process
        Dim procs() As Process
        Dim p_f As String

        currentproc = Diagnostics.Process.GetCurrentProcess

        Try
            ' Other instances of this application running?
            procs = Diagnostics.Process.GetProcessesByName(currentproc.ProcessName)
            p_f = Assembly.GetExecutingAssembly.Location.Replace("/", "\\")
            p_f = clsFile.StripPath(p_f)

            ' actually the second instance ist always a new process
            For Each mpr In procs
                ' The current process is in its own name list and is skipped by Id; the first
                ' other process whose stripped file name matches ends the search.
                If (mpr.Id <> currentproc.Id) Then
                    If p_f = clsFile.StripPath(mpr.MainModule.FileName) Then
                        proc = mpr

                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            ' Reading MainModule can fail, for example on access denied; the exception text is
            ' shown and proc stays Nothing, since it is set only just before Exit For.
            MsgBox(ex.ToString)
        End Try
        Return proc
    End Function

    Public Function SwitchToProcessInstance(ByVal proc As Process, ByVal cmdline As String) As Boolean

        Dim hwnd As IntPtr

        ' MainWindowHandle is zero when the process has no main window, and the switch then
        ' returns False.
        hwnd = proc.MainWindowHandle
        Return SwitchToWindowInstance(hwnd, cmdline)
    End Function

    ''---------------------------------------------------------
    '' Try to set focus to Quanevel main window
    Public Function SwitchToWindowInstance(ByVal hwnd As IntPtr, ByVal cmdline As String) As Boolean

        Dim winstate As Boolean = False

        If hwnd.ToInt32 <> IntPtr.Zero.ToInt32 Then
            ' Restore window if minimised. Do not restore if already in 
            ' normal or maximised window state, since we don't want to 
            ' change the current state of the window.
            If ((IsIconic(hwnd) <> 0)) Then ShowWindow(hwnd, SW_RESTORE)

            ' Set main window to foreground
            SetForegroundWindow(hwnd)

            ' send new command line parameters
            If cmdline <> "" Then SendDataToWindow(hwnd, cmdline)

            ' True whenever the handle is non-zero, whatever the window calls or the send
            ' returned.
            winstate = True

        End If

        Return winstate
    End Function

End Module
