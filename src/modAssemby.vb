' Creates plugin objects from .NET assemblies by reflection and checks that they implement a named
' interface. LoadObjectByReg and LoadObjectControl only gather the assembly path, the object name
' and the class prefix, either from registry values or from a user-interface ProgId, and hand them
' to LoadObject. LoadObject loads the assembly, or reuses the caller's assembly when no path is
' given. It creates either the named type or the first type implementing the interface, then
' compares the interface's defining assembly with the one PWPO uses. Load and creation failures
' show a message through ShowMessage, with fields joined by '|', and return Nothing.
Imports Microsoft.Win32
Imports PWID
Imports PWUtil4
Friend Module modAssemby
    Public Function LoadObjectByReg(ByVal regbasepath As String, ByVal registrypath As String, ByVal objecttype As String) As Object
        Dim Path As String
        Dim obj As String
        Dim file As String
        Dim msgstr As String
        ' PATH holds the assembly file and OBJECT the dotted type name; the section's default
        ' value is the text used in messages, falling back to the registry path.
        Path = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath, registrypath, "PATH", ""))
        obj = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath, registrypath, "OBJECT", ""))
        ' NextString splits OBJECT at a dot. The part it returns goes to LoadObject as the object
        ' name, and obj, as left by the call, goes as the class prefix.
        file = clsStringUtil.NextString(obj, ".")
        msgstr = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, regbasepath, registrypath, "", ""))
        If msgstr = "" Then
            msgstr = registrypath
        End If
        Return LoadObject(Path, file, obj, objecttype, msgstr)
    End Function
    
    Public Function LoadObjectControl(ByVal src As Object, ByVal typ As PWID.QuaneVelEnumUserinterfaceType, ByVal typinfo As String) As Object
        Dim obj As String
        Dim file As String
        Dim regkey As String
        Dim winstyp As PWID.QuaneVelEnumWindowDisplayTyp
        Dim progId As String
        Dim ping As Boolean
        Dim tmpstr As String
        
        progId = GetUserInterfaceProgId(src, typ, typinfo, winstyp, ping)
        ' An empty ProgId ends the call before any assembly is touched.
        If progId = "" Then
            Return False
        End If
        tmpstr = ""
        ' A ProgId may carry an assembly path before '|' and a prefix before '.'. Each part is
        ' split off only when its separator occurs, so a bare name leaves file and obj empty;
        ' LoadObject then creates that type by name in src's own assembly, using the assembly's
        ' name as prefix.
        If InStr(progId, "|") > 0 Then
            tmpstr = clsStringUtil.NextString(progId, "|")
        End If
        obj = ""
        If InStr(progId, ".") > 0 Then
            obj = clsStringUtil.NextString(progId, ".")
        End If
        file = tmpstr
        regkey = progId
        Return LoadObject(file, regkey, obj, "IQuaneVelControl", "Window", src)
    End Function
    
    Public Function LoadObject(ByVal objpath As String, ByVal objname As String, ByVal clsname As String, ByVal objecttype As String, ByVal msgstr As String, Optional ByVal srcobj As Object = Nothing) As Object
        Dim addinass As System.Reflection.Assembly
        Dim obj As Object
        Dim interfacetype As System.Type
        Dim classtype As System.Type
        Dim descriptortype As System.Type
        Dim msgtext As String
        Dim sender As Short
        Dim typ As PWID.QuaneVelEnumMessageTypes
        Dim maxduration As Long
        
        LoadObject = Nothing
        obj = Nothing
        
        ' The path placeholder is expanded to the installation path, so paths stored in the
        ' registry can refer to the installation folder.
        objpath = Replace(objpath, "$(QuaneVelPath)", modGlobalVariables.QuaneVel.Path, 1, -1, CompareMethod.Binary)
        If objpath = "" And srcobj Is Nothing Then
            If Not clsFile.FileExist(objpath) Then
                sender = ERR_OBJ_NOT_FOUND
                typ = PWID.QuaneVelEnumMessageTypes.Information
                maxduration = 0
                msgtext = msgstr & "|" & objpath
                Call ShowMessage(sender, typ, maxduration, msgtext)
                Exit Function
            End If
        End If
        
        ' With a path, the assembly is loaded from that file. Without one, the assembly defining
        ' srcobj's type is used, so LoadObjectControl can create controls defined alongside the
        ' caller.
        If objpath <> "" Then
            Try
                addinass = System.Reflection.Assembly.LoadFrom(objpath)
            Catch exp As Exception
                sender = ERR_OBJ_LOAD
                typ = PWID.QuaneVelEnumMessageTypes.Information
                maxduration = 0

                msgtext = msgstr & "|" & objpath & "|" & exp.Message

                Call ShowMessage(sender, typ, maxduration, msgtext)

                Exit Function
            End Try
        Else
            addinass = System.Reflection.Assembly.GetAssembly(srcobj.GetType)
        End If

        obj = Nothing
        If objname = "" Then
            ' When no object name is given, types are tried in GetTypes order, and the first one
            ' implementing objecttype that can be instantiated is used. Exceptions from a single
            ' type are swallowed so the scan moves on.
            For Each classtype In addinass.GetTypes
                Try
                    interfacetype = classtype.GetInterface(objecttype)
                 
                    If Not interfacetype Is Nothing Then
                        obj = addinass.CreateInstance(classtype.FullName)
                    End If
                Catch exp As Exception
                End Try
                If Not (obj Is Nothing) Then
                    Exit For
                End If
            Next classtype

            If obj Is Nothing Then
                sender = ERR_OBJ_LOAD
                typ = PWID.QuaneVelEnumMessageTypes.Information
                maxduration = 0
                msgtext = msgstr & "|" & objpath & "|" & "NO PWBO object available in DLL"
                Call ShowMessage(sender, typ, maxduration, msgtext)
                Exit Function
            End If
        Else
            Try

                ' Without a class prefix, the assembly's simple name is used: for an assembly
                ' named Tools and the object Main, the type Tools.Main is created.
                If clsname = "" Then
                    clsname = addinass.GetName.Name()
                End If

                obj = addinass.CreateInstance(clsname & "." & objname)
                If obj Is Nothing Then
                    sender = ERR_OBJ_LOAD
                    typ = PWID.QuaneVelEnumMessageTypes.Information
                    maxduration = 0

                    msgtext = msgstr & "|" & objpath & "|Object <" & addinass.GetName.Name() & "." & objname & "> not in DLL"

                    Call ShowMessage(sender, typ, maxduration, msgtext)
                    Exit Function
                End If
            Catch exp As Exception
                sender = ERR_OBJ_LOAD
                typ = PWID.QuaneVelEnumMessageTypes.Information
                maxduration = 0

                msgtext = msgstr & "|" & objpath & "|" & exp.Message

                Call ShowMessage(sender, typ, maxduration, msgtext)

                Exit Function
            End Try
        End If

        ' The interface is checked again because the named path never checked it. It must come
        ' from the same assembly, full name and version included, as IQuaneVelDescriptor on PWPO;
        ' otherwise the object is rejected.
        If Not obj Is Nothing Then
            classtype = obj.GetType()
            interfacetype = classtype.GetInterface(objecttype)
            If interfacetype Is Nothing Then
                ' An object lacking the interface is dropped without a message.
                obj = Nothing
            Else
                descriptortype = modGlobalVariables.PWPO.GetType().GetInterface("IQuaneVelDescriptor")

                ' In .NET, interfaces of the same name from assemblies with different identities
                ' are distinct types, so a mismatch here would make the host's cast to its own
                ' interface fail.
                If Not descriptortype.Assembly.FullName = interfacetype.Assembly.FullName Then
                    sender = ERR_OBJ_DOES_NOT_SUPPORT_PWID
                    typ = PWID.QuaneVelEnumMessageTypes.Information
                    maxduration = 0
                    Call ShowMessage(sender, typ, maxduration, msgstr)

                    obj = Nothing
                End If
            End If
        End If

        LoadObject = obj
    End Function

End Module
