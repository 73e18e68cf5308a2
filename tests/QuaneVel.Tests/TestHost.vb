Imports PWID

' The tests share the program's global state, so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The program's globals as MainPW sets them up before the main window; messages are
''' recorded instead of shown.</summary>
Public Class TestHost
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        modGlobalVariables.QuaneVel = New clsQuaneVel()
        MainLanguage = New clsLanguage(QuaneVel, "PWLNG", "PWHLPGER.CHM", "GER", "Deutsch", 1031)
        ADDINCol = New clsCollection
        PWPO = New clsPWPO
        PWPOUiKernel = PWPO
        PWPOWindowCol = PWPO
        AddHandler CType(PWPO, IQuaneVelUIKernel).ShowMessageBoxAllowed,
            Sub(sender As Object, e As IShowMessageBoxAllowedEventArgs)
                Messages.Add(e.Message)
                e.Allowed = False
            End Sub
    End Sub

    Public Shared ReadOnly Property BinPath(ByVal file As String) As String
        Get
            Return Path.Combine(Path.GetDirectoryName(GetType(TestHost).Assembly.Location), file)
        End Get
    End Property

    Public Shared Sub WriteKey(ByVal key As String, ByVal ParamArray values() As String)
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(key)
            For i As Integer = 0 To values.Length - 1 Step 2
                k.SetValue(values(i), values(i + 1))
            Next
        End Using
    End Sub
End Class
