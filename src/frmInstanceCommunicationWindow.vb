' Receives command lines from a second start of the program through WM_COPYDATA and forwards each
' one to PWPO's DoOnSingleInstanceActivatedCallback, which is looked up by reflection. The
' constructor prefixes the caption with a fixed GUID string.
Partial Public Class frmInstanceCommunicationWindow
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        Me.Text = "{37C478DE-3BE0-42E5-8313-F49D0812B26B}" & Me.Text
    End Sub

    Private Delegate Sub DoOnSingleInstanceCallbackDelegate(ByVal cmdline As String)

    Friend Sub DoOnSingleInstanceCallback(ByVal cmdline As String)

        Dim mi As System.Reflection.MethodInfo
        mi = PWPO.GetType.GetMethod("DoOnSingleInstanceActivatedCallback", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public, System.Type.DefaultBinder, New System.Type() {GetType(System.String)}, Nothing)
        Debug.Assert(mi IsNot Nothing)

        ' Calls from another thread are re-posted with BeginInvoke, so the reflected method runs
        ' on the form's thread and the caller does not wait.
        If InvokeRequired Then
            Dim args() As Object = {cmdline}
            BeginInvoke(New DoOnSingleInstanceCallbackDelegate(AddressOf DoOnSingleInstanceCallback), args)
        Else
            mi.Invoke(PWPO, New String() {cmdline})
        End If


    End Sub

    ''' <summary>
    ''' A second start hands its command line over with WM_COPYDATA (modInstance.SendDataToWindow).
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = 74 Then ' WM_COPYDATA
            Dim cds As modInstance.CopyDataStruct = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(m.LParam, GetType(modInstance.CopyDataStruct)), modInstance.CopyDataStruct)
            ' cbData counts bytes, so halving it gives UTF-16 characters, and trailing nulls sent
            ' with the string are trimmed.
            DoOnSingleInstanceCallback(System.Runtime.InteropServices.Marshal.PtrToStringUni(cds.lpData, cds.cbData \ 2).TrimEnd(ControlChars.NullChar))
            ' Returning 1 tells the sender the data was handled.
            m.Result = New IntPtr(1)
        Else
            MyBase.WndProc(m)
        End If
    End Sub

End Class
