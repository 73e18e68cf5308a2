' Reads a delimited version file into a structure, and saves and restores form geometry in the
' registry. LoadVersion reads QUANEVEL.VER from a given folder or from QuaneVel.path and extracts
' eight marked fields. It joins those fields into a key and clears companymainscreen when GetCrc32
' of that key differs from the stored hexadecimal checksum. The window helpers share one text
' format, width x height + left + top followed by semicolon-separated state, stored under a
' "Windows" section per form type name or given name. The save methods write that text, and the
' restore methods parse it, keep the window on screen and apply it. BuildUniqueName and
' ExtractPrintWindowId compose and split window identifiers.
Imports System.Runtime.InteropServices
Imports PWUtil4
Imports PWID
Imports System.Reflection

#Region " Program Version "

Module modVersion
#Region " Api "

#End Region

#Region " Member Variables "
   ''' <summary>
   ''' Each field is stored as this delimiter, a one-letter id, the delimiter again, and then the
   ''' value up to the next delimiter, e.g. $#$#A$#$#value$#$#.
   ''' </summary>
   Private Const CVER_DELIMTER = "$#$#"

   Private Const CVER_ID_COMPANY = "A"
   Private Const CVER_ID_VERSION = "B"
   Private Const CVER_ID_PROGRAMVERSION = "F"
   Private Const CVER_ID_CONTACT = "C"
   Private Const CVER_ID_PATCH = "D"
   Private Const CVER_ID_COMPANYMAINSCREEN = "G"

   Private Const CVER_ID_HTMLHELPTEXT = "H"
   Private Const CVER_ID_HTMLHELPLINK = "I"
   ''' <summary>
   ''' This field holds a hexadecimal number that LoadVersion compares against a CRC of the other
   ''' fields.
   ''' </summary>
   Private Const CVER_ID_CHECKSUM = "Z"
   Private Const CVER_FILE = "QUANEVEL.VER"

#End Region

#Region " QuaneVelVersion "

  ''' <summary>
  ''' Holds the text fields that LoadVersion extracts; all are reset to empty first, so a missing
  ''' file leaves them empty.
  ''' </summary>
  Public Structure QuaneVelVersion
      Dim typ As String
      Dim version As String
      Dim patch As String
      Dim company As String
      Dim contact As String
      Dim companymainscreen As String
      Dim htmlhelptext As String
      Dim htmlhelplink As String
    End Structure

#End Region

#Region " Property "

#End Region

#Region " Method "

   ''' <summary>
   ''' Returns False only when the file does not exist; otherwise it returns True, even when the
   ''' checksum differs. A non-empty Path is joined directly to the file name, so it needs its
   ''' trailing separator.
   ''' </summary>
   Public Function LoadVersion(ByRef PWVer As QuaneVelVersion, Optional ByRef Path As String = "") As Boolean
      Dim ln As String = ""
      Dim crc As Integer
      ' The key collects the fields in the fixed order typ, company, contact, version, patch,
      ' companymainscreen, htmlhelptext and htmlhelplink, then a constant suffix; changing that
      ' order changes the computed CRC.
      Dim key As String = "PWMAGIC"
      PWVer.typ = ""
      PWVer.version = ""
      PWVer.patch = ""
      PWVer.company = ""
      PWVer.contact = ""
      PWVer.companymainscreen = ""
      PWVer.htmlhelptext = ""
      PWVer.htmlhelplink = ""
      Dim fnr As Short
      Dim fn As String
      LoadVersion = False

      If Path <> "" Then
         fn = Path & CVER_FILE
      Else
         fn = QuaneVel.path & CVER_FILE
      End If

      If Not clsFile.FileExist(fn) Then Exit Function

      fnr = FreeFile()
      FileOpen(fnr, fn, OpenMode.Input)
      ' The whole file is joined into one string with CRLF after each line, so every marker is
      ' searched across the entire text.
      Do Until EOF(fnr)
         Dim s As String
         s = LineInput(fnr)
         ln = ln & s & vbCrLf
      Loop
      FileClose(fnr)

      PWVer.typ = ln
      ' Each field is cut in two steps: the first call drops the text up to and including its
      ' marker, and the second takes the value up to the next delimiter. typ is read from marker
      ' B, while version uses F.
      clsStringUtil.NextString(PWVer.typ, CVER_DELIMTER & CVER_ID_VERSION & CVER_DELIMTER)
      PWVer.typ = clsStringUtil.NextString(PWVer.typ, CVER_DELIMTER)
      key = key & PWVer.typ

      PWVer.company = ln
      clsStringUtil.NextString(PWVer.company, CVER_DELIMTER & CVER_ID_COMPANY & CVER_DELIMTER)
      PWVer.company = clsStringUtil.NextString(PWVer.company, CVER_DELIMTER)
      key = key & PWVer.company

      PWVer.contact = ln
      clsStringUtil.NextString(PWVer.contact, CVER_DELIMTER & CVER_ID_CONTACT & CVER_DELIMTER)
      PWVer.contact = clsStringUtil.NextString(PWVer.contact, CVER_DELIMTER)
      key = key & PWVer.contact

      PWVer.version = ln
      clsStringUtil.NextString(PWVer.version, CVER_DELIMTER & CVER_ID_PROGRAMVERSION & CVER_DELIMTER)
      PWVer.version = clsStringUtil.NextString(PWVer.version, CVER_DELIMTER)
      key = key & PWVer.version

      PWVer.patch = ln
      clsStringUtil.NextString(PWVer.patch, CVER_DELIMTER & CVER_ID_PATCH & CVER_DELIMTER)
      PWVer.patch = clsStringUtil.NextString(PWVer.patch, CVER_DELIMTER)
      key = key & PWVer.patch

      PWVer.companymainscreen = ln
      clsStringUtil.NextString(PWVer.companymainscreen, CVER_DELIMTER & CVER_ID_COMPANYMAINSCREEN & CVER_DELIMTER)
      PWVer.companymainscreen = clsStringUtil.NextString(PWVer.companymainscreen, CVER_DELIMTER)
      key = key & PWVer.companymainscreen

      PWVer.htmlhelptext = ln
      clsStringUtil.NextString(PWVer.htmlhelptext, CVER_DELIMTER & CVER_ID_HTMLHELPTEXT & CVER_DELIMTER)
      PWVer.htmlhelptext = clsStringUtil.NextString(PWVer.htmlhelptext, CVER_DELIMTER)
      key = key & PWVer.htmlhelptext

      PWVer.htmlhelplink = ln
      clsStringUtil.NextString(PWVer.htmlhelplink, CVER_DELIMTER & CVER_ID_HTMLHELPLINK & CVER_DELIMTER)
      PWVer.htmlhelplink = clsStringUtil.NextString(PWVer.htmlhelplink, CVER_DELIMTER)
      key = key & PWVer.htmlhelplink

      ln = ln
      ' The checksum is cut from the Z marker the same way and read as hexadecimal; if the
      ' conversion throws, crc stays 0.
      clsStringUtil.NextString(ln, CVER_DELIMTER & CVER_ID_CHECKSUM & CVER_DELIMTER)
      ln = clsStringUtil.NextString(ln, CVER_DELIMTER)
      Try
         crc = Val("&H" & ln)
      Catch ex As Exception
         crc = 0
      End Try

      key = key & "1.4.W.P"
      ' A mismatch clears only companymainscreen; every other field stays as read.
      If crc <> GetCrc32(key, -1) Then
         PWVer.companymainscreen = ""
      End If

      LoadVersion = True
   End Function

#End Region
End Module
#End Region

#Region " Program Window "
Module modWindow

#Region " Member Variables "

   ''' <summary>
   ''' Formats the current geometry as WidthxHeight+Left+Top, e.g. 800x600+10+20 for an 800 by 600
   ''' form at (10,20).
   ''' </summary>
   Public Function GetScreenPosition(ByVal f As Form) As String
      Return f.Size.Width.ToString & "x" & f.Size.Height.ToString & "+" & f.Location.X.ToString & "+" & f.Location.Y.ToString
   End Function

   ''' <summary>
   ''' Applies the text stored by WindowSaveScreenPosition and returns True only when a positive
   ''' width and height were applied. maximize starts True, so when there is no stored entry, or the
   ''' stored size is not positive, the form is maximized.
   ''' </summary>
   Public Function WindowRestoreScreenPosition(ByVal f As Form) As Boolean
      Const ds As String = ";"
      Dim maximize As Boolean = True
      Dim buffer As String
      Dim left As Short
      Dim top As Short
      Dim width As Short
      Dim height As Short
      Dim size As Boolean = False

      buffer = clsRegistry.GetSettingExt(QuaneVel.currentuserregistrypath, "Windows", TypeName(f), "")
      If buffer <> "" Then
         ' For 800x600+10+20;;MAXIMIZED these calls yield 800, 600, 10 and 20, the next one skips
         ' the empty field, and the last returns MAXIMIZED; an entry without that suffix yields an
         ' empty last field, so the form is not maximized.
         width = Val(clsStringUtil.NextString(buffer, "x"))
         height = Val(clsStringUtil.NextString(buffer, "+"))
         left = Val(clsStringUtil.NextString(buffer, "+"))
         top = Val(clsStringUtil.NextString(buffer, ";"))
         clsStringUtil.NextString(buffer, ";")
         maximize = (clsStringUtil.NextString(buffer, ";").ToUpper = "MAXIMIZED")

         If (width > 0 And height > 0) Then
            If width > SystemInformation.VirtualScreen.Width Then
               width = SystemInformation.VirtualScreen.Width
            End If

            If height > SystemInformation.VirtualScreen.Height Then
               height = SystemInformation.VirtualScreen.Height
            End If

            ' The size is first capped to the virtual screen, and then the origin is moved so the
            ' window lies inside it. E.g. on a 1920-wide screen at X=0, left 1500 with width 800
            ' reaches 2300, so left becomes 1120.
            If left + width > SystemInformation.VirtualScreen.Width + SystemInformation.VirtualScreen.X Then
               left = SystemInformation.VirtualScreen.Width + SystemInformation.VirtualScreen.X - width
            Else
               If left < SystemInformation.VirtualScreen.X Then
                  left = SystemInformation.VirtualScreen.X
               End If
            End If

            If top + height > SystemInformation.VirtualScreen.Height + SystemInformation.VirtualScreen.Y Then
               top = SystemInformation.VirtualScreen.Height + SystemInformation.VirtualScreen.Y - height
            Else
               If top < SystemInformation.VirtualScreen.Y Then
                  top = SystemInformation.VirtualScreen.Y
               End If
            End If
            size = True
         End If


         If size Then
            ' Set window size
            On Error Resume Next                        ' For minimized windows
            f.Width = width
            f.Height = height
            f.Left = left
            f.Top = top
            On Error GoTo 0
         Else
            ' Window size stored seems to be wrong, maximize!
            maximize = True
         End If
      End If

      If maximize Then
         On Error Resume Next                        ' For minimized windows
         f.WindowState = FormWindowState.Maximized
         On Error GoTo 0
      End If

      Return size
   End Function


   ''' <summary>
   ''' A maximized form stores the passed restorescreenposition followed by ;;MAXIMIZED, a minimized
   ''' form stores it alone, and any other state stores the live geometry from GetScreenPosition.
   ''' </summary>
   Public Sub WindowSaveScreenPosition(ByVal f As Form, ByVal restorescreenposition As String)
      Dim buffer As String

      Select Case f.WindowState
         Case FormWindowState.Maximized
            buffer = restorescreenposition & ";" & ";MAXIMIZED"
         Case FormWindowState.Minimized
            buffer = restorescreenposition
         Case Else
            buffer = GetScreenPosition(f)
      End Select
      clsRegistry.SaveSettingExt(QuaneVel.currentuserregistrypath, "Windows", TypeName(f), buffer)
   End Sub


   ''' <summary>
   ''' Writes WidthxHeight+Left+Top;snapstate, e.g. 800x600+10+20;2, or MAXIMIZEDx;snapstate for a
   ''' maximized form. A minimized form writes an empty value, which the restore methods treat as
   ''' having no entry. This overload writes under LocalMachineRegistryPath.
   ''' </summary>
   Public Sub WindowSavePosition(ByVal f As Form, Optional ByRef snapstate As Integer = Nothing, Optional ByVal name As String = "")
      Dim width As Short
      Dim height As Short
      Dim left As Short
      Dim top As Short
      Dim buffer As String

      If f.WindowState = FormWindowState.Maximized Then
         buffer = "MAXIMIZEDx"
      ElseIf f.WindowState = FormWindowState.Minimized Then
         buffer = ""
      Else
         width = f.Width
         height = f.Height
         left = f.Left
         top = f.Top
         buffer = Format(width, "0") & "x" & Format(height, "0") & "+" & Format(left, "0") & "+" & Format(top, "0")
      End If
      If buffer <> "" Then
         ' Str puts a leading space before a non-negative number, and Trim removes it.
         buffer = buffer & ";" & Trim(Str(snapstate))
      End If
      If name = "" Then
         name = TypeName(f)
      End If
      clsRegistry.SaveSettingExt(QuaneVel.LocalMachineRegistryPath, "Windows", name, buffer)
   End Sub

   ''' <summary>
   ''' Uses the same format as the other overload, but takes the geometry from location and size
   ''' instead of the form and writes under currentuserregistrypath.
   ''' </summary>
   Public Sub WindowSavePosition(ByVal f As Form, ByRef location As Point, ByRef size As Size, Optional ByRef snapstate As Integer = Nothing, Optional ByVal name As String = "")
      Dim width As Short
      Dim height As Short
      Dim left As Short
      Dim top As Short
      Dim buffer As String

      If f.WindowState = FormWindowState.Maximized Then
         buffer = "MAXIMIZEDx"
      ElseIf f.WindowState = FormWindowState.Minimized Then
         buffer = ""
      Else
         width = size.Width
         height = size.Height
         left = location.X
         top = location.Y
         buffer = Format(width, "0") & "x" & Format(height, "0") & "+" & Format(left, "0") & "+" & Format(top, "0")
      End If
      If buffer <> "" Then
         buffer = buffer & ";" & Trim(Str(snapstate))
      End If
      If name = "" Then
         name = TypeName(f)
      End If
      clsRegistry.SaveSettingExt(QuaneVel.currentuserregistrypath, "Windows", name, buffer)
   End Sub

   ''' <summary>
   ''' Applies an entry written by WindowSavePosition and returns the number after the first
   ''' semicolon as a Boolean, so a nonzero snapstate gives True. The lookup falls back to a direct
   ''' HKCU read and then to defsetting, and sets defvalues True whenever the first read was empty.
   ''' When nothing is found it returns False. With sizeflag False only the position is applied.
   ''' </summary>
   Public Function WindowRestorePosition(ByVal f As Form, Optional ByVal sizeflag As Boolean = True, Optional ByRef defvalues As Boolean = False, Optional ByVal name As String = "", Optional ByVal defsetting As String = "") As Boolean
      Dim buffer As String
      Dim maximized As Boolean
      Dim isochild As Boolean
      Dim path As String

      path = QuaneVel.currentuserregistrypath

      If name = "" Then
         name = TypeName(f)
      End If
      buffer = clsRegistry.GetSettingExt(path, "Windows", name, "")
      If buffer = "" Then
         buffer = clsRegistry.GetRegValue(Microsoft.Win32.Registry.CurrentUser, path, "Windows", name, "")
         defvalues = True
         If buffer = "" Then
            buffer = defsetting
         End If
         If buffer = "" Then
            Exit Function
         End If
      Else
         defvalues = False
      End If


      maximized = False
      ' From here on, any runtime error jumps to noprofile and returns whatever value has been
      ' assigned so far.
      On Error GoTo noprofile
      Dim winstr As String
      Dim left As Short
      Dim top As Short
      Dim width As Short
      Dim height As Short
      winstr = clsStringUtil.NextString(buffer, "x")
      If winstr = "MAXIMIZED" Then
         On Error Resume Next                        ' For minimized windows
         f.WindowState = FormWindowState.Maximized
         On Error GoTo noprofile
         maximized = True
         ' For MAXIMIZEDx;2, winstr holds MAXIMIZED; this call removes the empty field before the
         ' semicolon and leaves 2 for the return value.
         clsStringUtil.NextString(buffer, ";")
      Else
         width = Val(winstr)
         winstr = clsStringUtil.NextString(buffer, "+")
         height = Val(winstr)
         winstr = clsStringUtil.NextString(buffer, "+")
         left = Val(winstr)
         winstr = clsStringUtil.NextString(buffer, ";")
         top = Val(winstr)
      End If
      WindowRestorePosition = Val(buffer)

      With f
         If Not maximized Then
            If sizeflag Then
               .Width = width
               .Height = height
            End If
            .Left = left
            .Top = top
         End If

         ' The window is kept on screen only when it is not maximized, its snapstate is zero, and
         ' MainForm is set and not minimized.
         If .WindowState <> FormWindowState.Maximized And Not WindowRestorePosition Then
            On Error Resume Next                        ' For minimized windows
            isochild = False
            isochild = .IsMdiChild
            On Error GoTo noprofile

            If Not MainForm Is Nothing Then
               If MainForm.WindowState <> FormWindowState.Minimized Then
                  If isochild Then
                     ' An MDI child lying wholly left of 0 is moved to 0. One whose top is below
                     ' MainForm's height is moved up, e.g. top 900 in a 700-high main form with
                     ' height 300 becomes 400.
                     If .Left + .Width <= 0 Then
                        .Left = 0
                     End If
                     If .Top > MainForm.Height Then
                        .Top = MainForm.Height - .Height
                     Else
                        If .Top < 0 Then
                           .Top = 0
                        End If
                     End If
                  Else
                     ' Other forms are checked in the same way against the primary screen's
                     ' working area.
                     Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
                     If .Left + .Width < area.Left Then
                        .Left = area.Left
                     End If
                     If .Top > area.Top + area.Height Then
                        .Top = area.Top + area.Height - .Height
                     Else
                        If .Top < area.Top Then
                           .Top = area.Top
                        End If
                     End If
                  End If
               End If
            End If
         End If
      End With
      On Error GoTo 0

noprofile:
   End Function

   ''' <summary>
   ''' Parses the same entry without changing the form and returns True when parsing succeeds.
   ''' maximized is only ever set to True here, and snapstate is reset to 0. For a MAXIMIZED entry,
   ''' location and size are left as they were passed in.
   ''' </summary>
   Public Function WindowGetRestorePosition(ByVal f As Form, ByRef location As Point, ByRef size As Size, ByRef maximized As Boolean, ByRef snapstate As Integer, Optional ByVal name As String = "") As Boolean
      Dim buffer As String
      Dim path As String
      Dim winstr As String
      Const ds As String = "x"

      path = QuaneVel.currentuserregistrypath

      If name = "" Then
         name = TypeName(f)
      End If
      buffer = clsRegistry.GetSettingExt(path, "Windows", name, "")
      If buffer = "" Then
         buffer = clsRegistry.GetRegValue(Microsoft.Win32.Registry.CurrentUser, path, "Windows", name, "")
      End If

      If buffer = "" Then Return False

      snapstate = False
      WindowGetRestorePosition = False
      On Error GoTo noprofile
      Dim left As Short
      Dim top As Short
      Dim width As Short
      Dim height As Short

      winstr = clsStringUtil.NextString(buffer, ds)
      If winstr = "MAXIMIZED" Then
         maximized = True
      Else
         width = Val(winstr)
         winstr = clsStringUtil.NextString(buffer, "+")
         height = Val(winstr)
         winstr = clsStringUtil.NextString(buffer, "+")
         left = Val(winstr)
         winstr = clsStringUtil.NextString(buffer, ";")
         top = Val(winstr)
         snapstate = Val(buffer)
         location.X = left
         location.Y = top
         size.Width = width
         size.Height = height
      End If

      On Error GoTo 0
      Return True
noprofile:
      Return False

   End Function

   ''' <summary>
   ''' Concatenates the parts without separators, using the enum's numeric value, e.g. id W1, type 3
   ''' and typinfo abc give W13abc.
   ''' </summary>
   Public Function BuildUniqueName(ByVal id As String, ByVal typ As QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As String
      Return id & CStr(typ) & typinfo
   End Function

   ''' <summary>
   ''' Splits id|type|info: it returns the id, stores a numeric second part in uityp and any
   ''' remainder in uitypinfo. A second part that CInt cannot convert goes to printDoc instead. E.g.
   ''' P7|2|x gives P7, 2 and x, while P7|doc gives P7 with printDoc set to doc.
   ''' </summary>
   Public Function ExtractPrintWindowId(ByVal typinfo As String, Optional ByRef uityp As QuaneVelEnumUserinterfaceType = Nothing, Optional ByRef uitypinfo As String = "", Optional ByRef printDoc As String = "") As String
      Dim id As String
      Dim Typ As String

      id = clsStringUtil.NextString(typinfo, "|")
      If typinfo.Length > 0 Then
         Typ = clsStringUtil.NextString(typinfo, "|")
         Try
            uityp = CInt(Typ)
            If typinfo.Length > 0 Then
               uitypinfo = typinfo
            End If
         Catch ex As Exception
            printDoc = Typ
         End Try
      End If
      Return id
   End Function
#End Region

End Module
#End Region
