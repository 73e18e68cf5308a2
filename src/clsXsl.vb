' Builds printable output by running XSLT over print XML. LoadXmlFile reads a file into a string.
' LoadXslFile turns a stylesheet file into text by filling its $(...) tokens with the device name
' and localized labels. TransformPrintDoc applies either a passed stylesheet or one embedded in
' the print XML, and for the passed one it first sets its xsl:param values from the registry print
' settings. The label table is filled in New, so every instance has it before LoadXslFile runs.
Option Explicit On
Option Strict On

Imports System.Windows.Forms

Friend Class clsXsl

  ''' <summary>
  ''' One label entry: the name inside $(...) in a stylesheet, which is also the key looked up under
  ''' the Print section of MainLanguage, and the German text passed to that lookup as its default.
  ''' </summary>
  Private Structure XmlDictionary
    Dim placeholder As String
    Dim deftext As String
  End Structure

  ''' <summary>
  ''' Entries are used from index 1; index 0 is never written. New fills entries 1 to 27, leaving
  ''' room up to index 100.
  ''' </summary>
  Private XslDict(100) As XmlDictionary
  ''' <summary>
  ''' Index of the last filled entry, not of the next free one: New increments only before each
  ''' following entry, so the count ends at 27 and the loop in LoadXslFile runs 1 To XslDictCount
  ''' inclusive.
  ''' </summary>
  Private XslDictCount As Integer = 1

  ''' <summary>
  ''' Returns the whole file as a string, or the empty string when the file is missing or any read
  ''' throws. With usetemplatepath the name is prefixed with QuaneVel.XMLTemplatePath, so it must
  ''' not already carry that folder.
  ''' </summary>
  Public Function LoadXmlFile(ByVal File As String, Optional ByVal notfoundiserror As Boolean = False, Optional ByVal usetemplatepath As Boolean = True) As String
    Try
      Dim Fl As Integer
      Dim xsl As String = ""
      If usetemplatepath Then
        File = QuaneVel.XMLTemplatePath & File
      End If
      If PWUtil4.clsFile.FileExist(File) Then
        Fl = FreeFile()
        FileOpen(Fl, File, OpenMode.Binary, OpenAccess.Read)
        ' The buffer is sized to the file length first because FileGet on a binary-mode file reads
        ' as many characters as the string already holds; a 2,048-byte file gives a
        ' 2,048-character string read in one call.
        xsl = Space(CInt(LOF(Fl)))
        FileGet(Fl, xsl)
        FileClose(Fl)
      End If
      LoadXmlFile = xsl
    Catch
      LoadXmlFile = ""
    End Try
  End Function
  Public Function LoadXslFile(ByVal File As String, ByVal name As String, Optional ByVal notfoundiserror As Boolean = True) As String
    Dim xsl As String
    Dim X As Integer
    ' The path is used as given, without the template folder prefix.
    xsl = LoadXmlFile(File, notfoundiserror, False)
    ' The device name replaces $(DTMNAME) first, and each table label then replaces its own token;
    ' every inserted value passes through AnsiToHtml.
    xsl = PWUtil4.clsStringUtil.ResolveString(xsl, "$(DTMNAME)", PWUtil4.clsStringUtil.AnsiToHtml(name))
    ' Every searched token includes its closing parenthesis, so $(Device) never matches inside
    ' $(DeviceTag), and the order of the entries does not change the result.
    For X = 1 To XslDictCount
      xsl = PWUtil4.clsStringUtil.ResolveString(xsl, "$(" & XslDict(X).placeholder & ")", PWUtil4.clsStringUtil.AnsiToHtml(MainLanguage.GetString("Print", XslDict(X).placeholder, XslDict(X).deftext)))
    Next
    LoadXslFile = xsl
  End Function

  ''' <summary>
  ''' Returns the transformed text of the whole print document, or the empty string if any step
  ''' throws, after ShowExeption has reported it. ownstylesheet tells the caller whether a
  ''' stylesheet embedded in the print XML was used instead of stylestream.
  ''' </summary>
  Public Function TransformPrintDoc(ByVal printXML As String, ByVal stylestream As String, Optional ByVal fdtstyle As Boolean = True, Optional ByRef ownstylesheet As Boolean = False) As String
    TransformPrintDoc = ""
    Try
      TraceIn()

      Dim NodeList As MSXML2.IXMLDOMNodeList = Nothing
      Dim Node As MSXML2.IXMLDOMNode
      Dim printer As clsDomXml
      Dim xsldoc As clsDomXml
      Dim PathPrintSettings As String
      Dim xslstylesheet As MSXML2.IXMLDOMNode
      Dim xslsnode As MSXML2.IXMLDOMNode
      Dim param As MSXML2.IXMLDOMNode

      PathPrintSettings = QuaneVel.LocalMachineRegistryPath

      printer = New clsDomXml
      printer.XmlStream = printXML
      ' Reset before the search so that a True left in the caller's variable never carries over.
      ownstylesheet = False

      If fdtstyle Then
        ' NodeList is filled only when fdtstyle is set; the loop that appends its nodes also sits
        ' inside an fdtstyle branch, so it never meets Nothing.
        NodeList = (CType(printer.DomObj, MSXML2.IXMLDOMDocument2)).selectNodes("FDT/DTMStyleForCompleteDocument/*")
        For Each Node In NodeList
          ' An xsl:stylesheet child means the print XML carries its own stylesheet; the search
          ' stops at the first one.
          If Node.nodeName = "xsl:stylesheet" Then
            ownstylesheet = True
            Exit For
          End If
        Next
      End If

      xsldoc = New clsDomXml
      ' Everything down to the Else only prepares the passed stylesheet; an embedded stylesheet is
      ' used as it stands, with no registry values applied.
      If Not (ownstylesheet) Then
        'Load the standard stylesheet
        CType(xsldoc.DomObj, MSXML2.IXMLDOMDocument2).loadXML(stylestream)
        xslstylesheet = CType(xsldoc.DomObj, MSXML2.IXMLDOMDocument2).selectSingleNode("/xsl:stylesheet")


        'ParsView
        param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parParsView""]")
        ' Each value is read from Settings\Print under the local-machine path, with the last
        ' argument as its default; an unset PrintParsView gives "table". stylestream must declare
        ' every xsl:param written for its mode, because a missing one leaves param Nothing, the
        ' .text write throws, and the call returns the empty string.
        param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintParsView", "table")

        'Gridlines
        param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parGridLines""]")
        param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintGridLines", "1")

        ' fdtstyle chooses the parameter set. The FDT set adds device description, group titles,
        ' unit, status, ranges, description and unit list. The other set adds depth indent and the
        ' tag, address, channel, type, device, manufacturer, date and comment fields.
        If fdtstyle Then
          'DescrDevices
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parDeviceDescr""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintDeviceDescr", "1")
        End If

        'Graphics
        param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parGraphics""]")
        param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintGraphics", "1")

        'xslParameter parParGroupTitle
        If fdtstyle Then
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parParGroupTitle""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintParGroupTitle", "1")
        End If

        'AttrNames
        param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parAttrNames""]")
        param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintAttrNames", "1")

        If Not (fdtstyle) Then
          'DepthIndent
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parDepthIndent""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintDepthIndent", "20")
        End If

        If fdtstyle Then
          'Unit
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parUnit""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintUnit", "1")

          'Status
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parStatus""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintStatus", "1")

          'Ranges
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parRanges""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintRanges", "1")

          'DescrParameter
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parDescription""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintDescription", "1")

          'UnitList
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parUnitList""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintUnitList", "1")

          'add DTMStyleForCompleteDocument Node from FDT-Transmit to the stylesheet
          xslsnode = CType(xsldoc.DomObj, MSXML2.IXMLDOMDocument2).selectSingleNode("/xsl:stylesheet/xsl:template[@match='fdtd:FDT/fdtd:DTMStyleForCompleteDocument']")
          For Each Node In NodeList
            If Not (Node.nodeName = "xsl:stylesheet") Then
              xslsnode.appendChild(Node)
            End If
          Next

        Else
          'DeviceTag
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parDeviceTag""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintDeviceTag", "1")

          'Address
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parAddress""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintAddress", "1")

          'PrintChannel
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parChannel""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintChannel", "1")

          'PrintDeviceType
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parDeviceType""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintDeviceType", "1")

          'PrintDevice
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parDevice""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintDevice", "0")

          'Manufacturer
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parManufacturer""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintManufacturer", "1")

          'Generated
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parGenerated""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintGenerated", "0")

          'LastChanged
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parLastChanged""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintLastChanged", "0")

          'Comment
          param = xslstylesheet.selectSingleNode("./xsl:param[@name = ""parComment""]")
          param.text = PWUtil4.clsRegistry.GetSettingExt(PathPrintSettings, "Settings\Print", "PrintComment", "0")
        End If
      Else
        ' The embedded stylesheet node is taken from the same print document that it then
        ' transforms.
        xslstylesheet = CType(printer.DomObj, MSXML2.IXMLDOMDocument2).selectSingleNode("FDT/DTMStyleForCompleteDocument/xsl:stylesheet")
      End If

      ' transformNode applies the stylesheet to the print document's root and returns the result
      ' as a string.
      TransformPrintDoc = CType(printer.DomObj, MSXML2.IXMLDOMDocument2).transformNode(xslstylesheet)

      TraceOut()
    Catch exp As Exception
      ShowExeption(exp)
    End Try
  End Function

  ''' <summary>
  ''' Fills the label table in a fixed order as entries 1 to 27. The last entry is written without a
  ''' following increment, which leaves XslDictCount on it.
  ''' </summary>
  Public Sub New()
    With XslDict(XslDictCount)
      .placeholder = "DeviceDescription"
      .deftext = "Geräte Beschreibung"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = ""
      .deftext = ""
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Manufacturer"
      .deftext = "Hersteller"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Device"
      .deftext = "Gerät"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Description"
      .deftext = "Beschreibung"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "ProjectPath"
      .deftext = "Projekt Pfad"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Unit"
      .deftext = "Einheit"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Range"
      .deftext = "Bereich"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "LowerValue"
      .deftext = "Untere Grenze"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "UpperValue"
      .deftext = "Obere Grenze"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Version"
      .deftext = "Version"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Classification"
      .deftext = "Klassifikation"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "DeviceParameters"
      .deftext = "Geräte-Parameter"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Name"
      .deftext = "Name"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Value"
      .deftext = "Wert"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "State"
      .deftext = "Status"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "UnitList"
      .deftext = "Einheit-Liste"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Tag"
      .deftext = "Tag"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Address"
      .deftext = "Adresse"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Channel"
      .deftext = "Kanal"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "DeviceTag"
      .deftext = "Geräte Tag"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "DeviceType"
      .deftext = "Geräte Typ (DTM)"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Device"
      .deftext = "Gerät"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Generated"
      .deftext = "Erfasst"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "LastChanged"
      .deftext = "Letzte Änderung"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "Comment"
      .deftext = "Kommentar"
    End With
    XslDictCount = XslDictCount + 1
    With XslDict(XslDictCount)
      .placeholder = "DevSpecData"
      .deftext = "Geräte-spezifische Daten"
    End With
  End Sub

End Class
