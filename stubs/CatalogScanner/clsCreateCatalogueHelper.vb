' Stand-in for the device-catalogue scanner that "QuaneVel.exe /CATALOGSCAN=<id>
' [/LASTPROGID=<progid>]" runs. In the full product it finds the installed device tools; here it
' reads the device-tool registrations under HKLM Software\QuaneVel\DeviceTools (one key a tool,
' named by its ProgId: Id, Name, Vendor, Group, Description, Supports, Requires, UseCases,
' Private) and writes the catalogue file Catalogue.xml beside this assembly, which the kernel
' reads. Entries hidden before stay hidden.
Namespace PWDO_FDT12_CatalogScanner

    Public Class clsCreateCatalogueHelper
        Private Const CREGPATH As String = "Software\QuaneVel\DeviceTools"
        Private ReadOnly m_Id As Integer
        Private ReadOnly m_LastProgId As String

        ''' <summary>id numbers the scan (it is written into the catalogue); lastprogid, when given,
        ''' resumes a scan after that tool and keeps the entries of the tools before it.</summary>
        Public Sub New(ByVal id As Integer, ByVal lastprogid As String)
            m_Id = id
            m_LastProgId = lastprogid
        End Sub

        Public Shared ReadOnly Property CatalogueFile() As String
            Get
                Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(clsCreateCatalogueHelper).Assembly.Location), "Catalogue.xml")
            End Get
        End Property

        Public Sub CreateCatalogue()
            Dim old As New XmlDocument
            If IO.File.Exists(CatalogueFile) Then old.Load(CatalogueFile)
            Dim doc As New XmlDocument
            Dim root As XmlElement = doc.CreateElement("Catalogue")
            root.SetAttribute("scan", m_Id.ToString())
            doc.AppendChild(root)

            Using tools As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(CREGPATH)
                Dim names() As String = If(tools Is Nothing, New String() {}, tools.GetSubKeyNames())
                Array.Sort(names, StringComparer.OrdinalIgnoreCase)
                For Each progid As String In names
                    Using tool As Microsoft.Win32.RegistryKey = tools.OpenSubKey(progid)
                        Dim id As String = CStr(tool.GetValue("Id", progid))
                        Dim resumed As Boolean = m_LastProgId <> "" AndAlso String.Compare(progid, m_LastProgId, True) <= 0
                        Dim known As XmlElement = CType(old.SelectSingleNode("/Catalogue/Device[@id='" & id & "']"), XmlElement)
                        If resumed AndAlso known IsNot Nothing Then
                            root.AppendChild(doc.ImportNode(known, True))
                        ElseIf Not resumed Then
                            root.AppendChild(Entry(doc, tool, id, known))
                        End If
                    End Using
                Next
            End Using
            doc.Save(CatalogueFile)
        End Sub

        Private Shared Function Entry(ByVal doc As XmlDocument, ByVal tool As Microsoft.Win32.RegistryKey, ByVal id As String, ByVal known As XmlElement) As XmlElement
            Dim e As XmlElement = doc.CreateElement("Device")
            e.SetAttribute("id", id)
            For Each name As String In New String() {"Name", "Vendor", "Group", "Description", "UseCases", "Private"}
                e.SetAttribute(name.ToLower(), CStr(tool.GetValue(name, "")))
            Next
            If known IsNot Nothing AndAlso known.GetAttribute("visible") = "0" Then e.SetAttribute("visible", "0")
            For Each kind As String In New String() {"Supports", "Requires"}
                For Each protocol As String In CStr(tool.GetValue(kind, "")).Split(","c)
                    If protocol.Trim() = "" Then Continue For
                    Dim p As XmlElement = doc.CreateElement(kind)
                    p.SetAttribute("id", protocol.Trim())
                    p.SetAttribute("name", protocol.Trim())
                    e.AppendChild(p)
                Next
            Next
            Return e
        End Function
    End Class

End Namespace
