' Routes diagnostic text to an optional trace object and to the PWBOLog log, and reports unhandled
' exceptions to PWBOError or, failing that, in a message box. The Trace methods bracket a call.
' The In methods log with a '+' prefix and then deepen m_StackDepth; the Out methods reduce it
' first and log with '-', so matching pairs print at the same indentation. Caller names come from
' the stack frame one level up. The module name is fixed on the first ShowData call.
Imports PWID

Friend Module modDebug
    Public Const PROT_INFO As Integer = 0
    Public Const PROT_ERROR As Integer = 1
    Public Const PROT_TRACE As Integer = 2
    
    Private m_Name As String
    Private m_DebugClass As clsDebug
    Private Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As Integer, ByVal lpWindowName As String) As Integer
    Private m_TracObj As Object = Nothing
    Private m_Initialized As Boolean = False
    ''' <summary>
    ''' Indentation, in spaces, for trace-object output. It is clamped at zero so that an extra Out
    ''' call cannot make it negative.
    ''' </summary>
    Private m_StackDepth As Integer = 0
    
    Private Sub Initialize()
        If m_Initialized Then Exit Sub
        Dim asse As System.Reflection.Assembly
        ' Initialize is called from ShowData in this module, so the calling assembly is this
        ' module's own; its full name is cut at the first comma, leaving the simple name.
        asse = System.Reflection.Assembly.GetCallingAssembly
        m_Name = asse.FullName
        m_Name = pwutil4.clsStringUtil.NextString(m_Name, ",")
        m_DebugClass = New clsDebug
        m_Initialized = True
    End Sub
    
    ' Show Exceptions
    ' Parameter:  exp   - exeption object
    Public Sub ShowExeption(ByVal exp As Exception)
        Try
            Dim availpwbo As Boolean
            ' Frame 1 is the method that called ShowExeption, and it is named in the report.
            Dim fr As System.Diagnostics.StackFrame = New System.Diagnostics.StackFrame(1)
            Dim meth As System.Reflection.MethodBase = fr.GetMethod()
            availpwbo = True
            ShowData(PROT_ERROR, Space(m_StackDepth) & "ERROR: " & exp.Message)
            If Not PWBOError Is Nothing Then
                Try
                    PWBOError.Add(m_DebugClass, "!!!!! Unhandled QuaneVel Exception !!!!" & vbCrLf & vbCrLf & _
                                    "METHOD: " & meth.ReflectedType.Name & "->" & meth.Name & vbCrLf & _
                                    "ERROR : " & exp.ToString())
                Catch
                    ' If PWBOError is missing or its Add throws, the same text is shown in a
                    ' message box instead. The outer Catch keeps this reporter from raising
                    ' anything itself.
                    availpwbo = False
                End Try
            Else
                availpwbo = False
            End If
            If availpwbo = False Then
                MsgBox("!!!!! Unhandled QuaneVel Exception !!!!" & vbCrLf & vbCrLf & _
                                    "METHOD: " & meth.ReflectedType.Name & "->" & meth.Name & vbCrLf & _
                                    "ERROR : " & exp.ToString(), MsgBoxStyle.Information)
            End If
        Catch
        End Try
    End Sub
    
    ' Prints debuginfo reaching a raiseevent to the debug msgbox, to a protokoll file or to the debugger
    ' Parameter:  typ     - debugtyp
    '             datastr - additional debuginfo
    Public Sub ShowData(ByVal typ As Integer, ByVal datastr As String)
        Dim typein As PWID.QuaneVelEnumLogTyp

        Call Initialize()
        Try
            If Not m_TracObj Is Nothing Then
                m_TracObj.ShowData(m_Name, typ, Space(m_StackDepth) & datastr)
            End If
        Catch exp As Exception
            ' A trace object that throws once is dropped, so later calls skip it.
            m_TracObj = Nothing
        End Try

        If Not PWBOLog Is Nothing Then
            ' PROT_ERROR maps to the error log type, PROT_TRACE to log type value 2 and anything
            ' else to value 0. The log receives the text without indentation.
            Select Case typ
                Case PROT_ERROR
                    typein = PWID.QuaneVelEnumLogTyp.EnumLogError
                Case PROT_TRACE
                    typein = CType(2, PWID.QuaneVelEnumLogTyp)
                Case Else
                    typein = CType(0, PWID.QuaneVelEnumLogTyp)
            End Select
            PWBOLog.Add(m_DebugClass, typein, datastr)
        End If
    End Sub

    Public Sub TraceFDTIn(ByVal text As String)
        Dim Stmp As String

        Try
            Stmp = "+FDT->" & text
            ShowData(PROT_TRACE, Stmp)
            m_StackDepth = m_StackDepth + 1
        Catch
        End Try
    End Sub

    Public Sub TraceIn()
        Dim Stmp As String
        Dim fr As System.Diagnostics.StackFrame
        Dim meth As System.Reflection.MethodBase

        Try
            fr = New System.Diagnostics.StackFrame(1)
            meth = fr.GetMethod()
            Stmp = "+" & meth.ReflectedType.Name & "->" & meth.Name
            ShowData(PROT_TRACE, Stmp)
            m_StackDepth = m_StackDepth + 1
        Catch
        End Try
    End Sub
    
    Public Sub TraceOut(Optional ByVal debugtime As pwutil4.clsTimeMeasure = Nothing)
        Dim Stmp As String
        Dim fr As System.Diagnostics.StackFrame
        Dim meth As System.Reflection.MethodBase
        
        Try
            fr = New System.Diagnostics.StackFrame(1)
            ' Depth is reduced before logging so the '-' line aligns with its '+' line.
            m_StackDepth = m_StackDepth - 1
            If m_StackDepth < 0 Then
                m_StackDepth = 0
            End If
            meth = fr.GetMethod()
            Stmp = meth.ReflectedType.Name & "->" & meth.Name
            If Not debugtime Is Nothing Then
                Stmp = Stmp & " (" & debugtime.ToString() & ")"
            End If
            ShowData(PROT_TRACE, "-" & Stmp)
        Catch
        End Try
    End Sub
    
    Public Sub TraceFDTOut(ByVal text As String)
        Dim Stmp As String
        
        Try
            m_StackDepth = m_StackDepth - 1
            If m_StackDepth < 0 Then
                m_StackDepth = 0
            End If
            Stmp = "-FDT->" & text
            ShowData(PROT_TRACE, Stmp)
        Catch
        End Try
    End Sub
    
End Module
