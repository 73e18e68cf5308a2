' Part of the stand-in for the business kernel "PWBO": the project file, a plain XML file of the
' stand-in's own with the node tree and the persistent data that the frame hands over.

Friend Class ProjectFile

    Friend Shared Function WriteNode(ByVal doc As XmlDocument, ByVal n As ProjectNode) As XmlElement
        Dim e As XmlElement = doc.CreateElement("Node")
        e.SetAttribute("id", n.id)
        e.SetAttribute("catalogue", n.Catalogue.id)
        e.SetAttribute("tag", n.Tag)
        e.SetAttribute("comment", n.NodeComment)
        e.SetAttribute("address", n.NodeAddress)
        e.SetAttribute("created", n.Created.ToString("o"))
        e.SetAttribute("changed", n.Changed.ToString("o"))
        For Each child As ProjectNode In n.Children.Items
            e.AppendChild(WriteNode(doc, child))
        Next
        Return e
    End Function

    Friend Shared Sub Save(ByVal filename As String, ByVal project As Project, ByVal data As Dictionary(Of String, String))
        Dim doc As New XmlDocument
        Dim root As XmlElement = doc.CreateElement("QuaneVelProject")
        root.SetAttribute("version", "1")
        doc.AppendChild(root)
        For Each n As ProjectNode In project.Roots.Items
            root.AppendChild(WriteNode(doc, n))
        Next
        For Each pair As KeyValuePair(Of String, String) In data
            Dim d As XmlElement = doc.CreateElement("Data")
            d.SetAttribute("id", pair.Key)
            d.InnerText = pair.Value
            root.AppendChild(d)
        Next
        doc.Save(filename)
    End Sub

    ''' <summary>Reads the nodes into project (which must be empty) and returns the persistent
    ''' data by id. Throws when the file is no project file or names an unknown device.</summary>
    Friend Shared Function Load(ByVal filename As String, ByVal project As Project, ByVal kernel As Kernel) As Dictionary(Of String, String)
        Dim doc As New XmlDocument
        doc.Load(filename)
        If doc.DocumentElement Is Nothing OrElse doc.DocumentElement.Name <> "QuaneVelProject" Then
            Throw New XmlException("no QuaneVel project file")
        End If
        For Each e As XmlElement In doc.DocumentElement.SelectNodes("Node")
            ReadNode(e, Nothing, project, kernel)
        Next
        Dim data As New Dictionary(Of String, String)
        For Each d As XmlElement In doc.DocumentElement.SelectNodes("Data")
            data(d.GetAttribute("id")) = d.InnerText
        Next
        Return data
    End Function

    Private Shared Sub ReadNode(ByVal e As XmlElement, ByVal parent As ProjectNode, ByVal project As Project, ByVal kernel As Kernel)
        Dim cat As IQuaneVelCatalogueNode = kernel.FindCatalogueNode(e.GetAttribute("catalogue"))
        If cat Is Nothing Then Throw New XmlException("unknown device " & e.GetAttribute("catalogue"))
        Dim n As New ProjectNode(e.GetAttribute("id"), cat, e.GetAttribute("tag"))
        n.NodeComment = e.GetAttribute("comment")
        n.NodeAddress = e.GetAttribute("address")
        Date.TryParse(e.GetAttribute("created"), Nothing, Globalization.DateTimeStyles.RoundtripKind, n.Created)
        Date.TryParse(e.GetAttribute("changed"), Nothing, Globalization.DateTimeStyles.RoundtripKind, n.Changed)
        project.Attach(n, parent)
        For Each c As XmlElement In e.SelectNodes("Node")
            ReadNode(c, n, project, kernel)
        Next
    End Sub
End Class
