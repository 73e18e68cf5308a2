''' <summary>
''' Base class with the Dispose contract of the project's classes: Dispose() calls the
''' overridable Dispose(True) and marks the object disposed when that succeeds.
''' </summary>
Public Class clsBase
    Implements IDisposable

    ''' <summary>
    ''' Set only after Dispose(True) returns True; the finalizer never sets it.
    ''' </summary>
    Private m_IsDisposed As Boolean = False

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return m_IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' If an override of Dispose(Boolean) returns False, the flag stays False and SuppressFinalize
    ''' is skipped, so a later Dispose() tries again and the finalizer still runs. Example: the
    ''' first call returns False and the second True; only then is the object marked disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_IsDisposed Then Return
        If Dispose(True) Then
            m_IsDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' disposing is True from Dispose() and False from the finalizer. An override's result decides
    ''' whether Dispose() marks the object disposed; this base version has nothing to release and
    ''' returns True.
    ''' </summary>
    Protected Overridable Function Dispose(ByVal disposing As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Runs only if Dispose() never succeeded, since a successful Dispose() suppresses
    ''' finalization. The result of Dispose(False) is ignored here.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub
End Class

''' <summary>
''' Base of the program's objects: a descriptor with an id of its own (a GUID made once per
''' instance) and the information of the program's assembly.
''' </summary>
Public Class clsPWBase
    Inherits clsBase
    Implements PWID.IQuaneVelDescriptor, PWID.IQuaneVelInfomation

    ''' <summary>
    ''' Set by the field initialiser when the instance is built and never changed afterwards. id
    ''' therefore stays the same for the object's life unless a subclass overrides
    ''' IQuaneVelDescriptor_id.
    ''' </summary>
    Private ReadOnly m_Id As String = clsGuid.GetGuid()

    Public Overridable ReadOnly Property IQuaneVelDescriptor_id() As String Implements PWID.IQuaneVelDescriptor.id
        Get
            Return m_Id
        End Get
    End Property

    Public Overridable ReadOnly Property IQuaneVelDescriptor_typ() As PWID.QuaneVelEnumObjectTyp Implements PWID.IQuaneVelDescriptor.typ
        Get
            Return PWID.QuaneVelEnumObjectTyp.PWObjekt
        End Get
    End Property

    Public Overridable ReadOnly Property IQuaneVelDescriptor_version() As String Implements PWID.IQuaneVelDescriptor.version
        Get
            ' The version of the assembly chosen by ProgramAssembly, written as dot-separated
            ' numbers.
            Return ProgramAssembly.GetName().Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' The IQuaneVelInfomation members are Private, so they are reached only through that interface
    ''' and subclasses cannot override them, unlike the Public Overridable descriptor members.
    ''' </summary>
    Private ReadOnly Property IQuaneVelInfomation_Company() As String Implements PWID.IQuaneVelInfomation.Company
        Get
            Dim attr() As Object = ProgramAssembly.GetCustomAttributes(GetType(Reflection.AssemblyCompanyAttribute), False)
            ' With no such attribute applied the array is empty, and the result is an empty text
            ' rather than Nothing.
            If attr.Length = 0 Then Return ""
            Return CType(attr(0), Reflection.AssemblyCompanyAttribute).Company
        End Get
    End Property

    Private ReadOnly Property IQuaneVelInfomation_CompanyIcon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.CompanyIcon
        Get
            ' Both icon members return Nothing, so callers must allow for no icon.
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IQuaneVelInfomation_Description() As String Implements PWID.IQuaneVelInfomation.Description
        Get
            Dim attr() As Object = ProgramAssembly.GetCustomAttributes(GetType(Reflection.AssemblyDescriptionAttribute), False)
            If attr.Length = 0 Then Return ""
            Return CType(attr(0), Reflection.AssemblyDescriptionAttribute).Description
        End Get
    End Property

    Private ReadOnly Property IQuaneVelInfomation_Icon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.Icon
        Get
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IQuaneVelInfomation_Name() As String Implements PWID.IQuaneVelInfomation.Name
        Get
            Return ProgramAssembly.GetName().Name
        End Get
    End Property

    ''' <summary>
    ''' GetEntryAssembly returns Nothing when the process was not started from a managed executable,
    ''' for example when unmanaged code loads this library. Then the assembly that defines clsPWBase
    ''' is used. The lookup is redone on every access.
    ''' </summary>
    Private Shared ReadOnly Property ProgramAssembly() As Reflection.Assembly
        Get
            Dim asm As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            If asm Is Nothing Then asm = GetType(clsPWBase).Assembly
            Return asm
        End Get
    End Property
End Class

''' <summary>
''' An object whose texts follow the selected language: clsLanguage calls Update after a switch.
''' </summary>
Public Interface IPWLanguage
    Inherits PWID.IQuaneVelDescriptor
    ''' <summary>
    ''' Update has no parameters and no result, so the call gives an implementer nothing but the cue
    ''' itself.
    ''' </summary>
    Sub Update()
End Interface
