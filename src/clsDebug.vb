' Exposes a debug object to the host through the descriptor and information interfaces. The id and
' object type are fixed, the version is built from the application version constants, and the name
' is read once from the calling assembly when the object is constructed.
Imports PWID
Imports PWUtil4
Public Class clsDebug

    Implements IQuaneVelDescriptor, IQuaneVelInfomation

    Dim m_Name As String


    Public ReadOnly Property [id]() As String Implements PWID.IQuaneVelDescriptor.id
        Get
            [id] = CCLASSID_DEBUG
        End Get
    End Property

    Public ReadOnly Property typ() As QuaneVelEnumObjectTyp Implements PWID.IQuaneVelDescriptor.typ
        Get
            typ = QuaneVelEnumObjectTyp.PWObjekt
        End Get
    End Property

    Public ReadOnly Property version() As String Implements PWID.IQuaneVelInfomation.version
        Get
            version = CStr(APPMAJOR) & "." & CStr(APPMINOR) & "." & CStr(APPREVISION) & "." & CStr(APPMINORREVISION)
        End Get
    End Property


    Public ReadOnly Property Company() As String Implements PWID.IQuaneVelInfomation.company
        Get
            Company = "Sample Automation Society"
        End Get
    End Property

    Public ReadOnly Property CompanyIcon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.companyIcon
        Get
            CompanyIcon = Nothing
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements PWID.IQuaneVelInfomation.description
        Get
            Description = ""
        End Get
    End Property

    Public ReadOnly Property Icon() As System.Drawing.Icon Implements PWID.IQuaneVelInfomation.icon
        Get
            Icon = Nothing
        End Get
    End Property


    Public ReadOnly Property Name() As String Implements PWID.IQuaneVelInfomation.name
        Get

            Name = m_Name
        End Get
    End Property

    Sub New()
        ' GetCallingAssembly returns the assembly of the code that ran New, so the name depends on
        ' which assembly creates the instance.
        m_Name = System.Reflection.Assembly.GetCallingAssembly.FullName
        ' FullName has the form "Name, Version=..., Culture=..., PublicKeyToken=...", and
        ' NextString is given the comma as its separator.
        m_Name = clsStringUtil.NextString(m_Name, ",")


    End Sub

End Class
