' Finds addin descriptions in the registry and loads addins from them. GetAddinDescriptions scans
' two registry locations once and caches the result. For the second location it keeps, per key,
' only the highest version that is not newer than the application's own. LoadAddin takes one
' description, creates the object through LoadObjectByReg, calls Initialise with PWPO and
' registers the wrapper in ADDINCol under the description's Id. When creation fails for an addin
' recorded as enabled, it shows a message and writes the disabled state back to the registry.
Imports Microsoft.Win32
Imports PWUtil4
Imports PWID

Friend Module modAddins
    
    ''' <summary>
    ''' Cache of descriptions keyed by Id. It stays Nothing until the first GetAddinDescriptions
    ''' call fills it; after that every call returns the same collection without rereading the
    ''' registry.
    ''' </summary>
    Private m_AddinDescCol As clsCollection = Nothing
    
    ' Loads an Addin and, if it was created, calls AddinKernel.Initialise with the PWPO object
    ' Parameter:   addindesc  - description of the addin
    ' Return:      Addin object or nothing on error
    Friend Function LoadAddin(ByVal addindesc As clsAddinDesc) As clsAddinWrapper
        Dim addinobj As PWID.IQuaneVelAddinKernel
        Dim addinwrapper As clsAddinWrapper = Nothing
        Dim state As Object
        ' Only an object that implements IQuaneVelAddinKernel comes back here; any load failure
        ' gives Nothing.
        addinobj = LoadObjectByReg(addindesc.RegBasePath, CPWADDIN & "\" & addindesc.RegSection, "IQuaneVelAddinKernel")
        If Not addinobj Is Nothing Then
            ' An addin whose Initialise returns False is neither wrapped nor added to ADDINCol,
            ' and the function returns Nothing for it, just as for a load failure.
            If addinobj.Initialise(modGlobalVariables.PWPO) Then
                addinwrapper = New clsAddinWrapper(addinobj, addindesc)
                ADDINCol.Add(addinwrapper, addindesc.Id)
            End If
        Else
            ' State is first looked up with the section as value name under the PWADDIN key. When
            ' that gives Nothing, the State value inside the section is read instead, defaulting
            ' to -1, which never equals CPWADDIN_ENABLE.
            state = clsRegistry.GetRegValue(Registry.LocalMachine, addindesc.RegBasePath, CPWADDIN, addindesc.RegSection, Nothing)
            If state Is Nothing Then
                state = clsRegistry.GetRegValue(Registry.LocalMachine, addindesc.RegBasePath & CPWADDIN, addindesc.RegSection, CPWADDIN_STATE, -1)
            End If
            ' Only an addin recorded as enabled is reported. Storing CPWADDIN_DISABLE afterwards
            ' means the same failing addin is no longer read as enabled on a later load.
            If state = CPWADDIN_ENABLE Then
                Dim addinname As String
                Dim sender As Short = MSG_ADDIN_DISABLE
                Dim typ As PWID.QuaneVelEnumMessageTypes = PWID.QuaneVelEnumMessageTypes.Information
                Dim maxduration As Long = 0

                addinname = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, addindesc.RegBasePath & CPWADDIN, addindesc.RegSection, "", ""))
                ' The section's default value serves as display name; when it is empty,
                ' PWADDIN\section is shown instead.
                If addinname = "" Then
                    addinname = CPWADDIN & "\" & addindesc.RegSection
                End If
                Call ShowMessage(sender, typ, maxduration, addinname)
                Call clsRegistry.SetRegValue(Registry.LocalMachine, addindesc.RegBasePath & CPWADDIN, addindesc.RegSection, CPWADDIN_STATE, CPWADDIN_DISABLE)
            End If
        End If
        LoadAddin = addinwrapper
    End Function
    
    ' Searches in registry for Addins and provides a collection of addin descriptions
    ' Return:    Collection of addin descriptions
    Friend Function GetAddinDescriptions() As clsCollection
        GetAddinDescriptions = Nothing
        ' The registry is scanned only while the cache is empty.
        If m_AddinDescCol Is Nothing Then
            m_AddinDescCol = New clsCollection

            '=== Default 1 package per Ini file ======
            Dim i As Integer
            Dim addindesc As clsAddinDesc
            Dim secarr As Collection
            Dim REGQUANEVEL As String = modGlobalVariables.QuaneVel.LocalMachineRegistryPath
            ' First location: every section under the running installation's PWADDIN key becomes a
            ' description whose Id is the section name, with version number 0. A missing key
            ' yields an empty collection, so the loop is skipped.
            secarr = clsRegistry.EnumerateSections(Registry.LocalMachine, REGQUANEVEL & CPWADDIN)
            If secarr Is Nothing Then
                secarr = New Collection
            End If
            For i = 1 To secarr.Count
                addindesc = New clsAddinDesc(CStr(secarr.Item(i)), REGQUANEVEL, CStr(secarr.Item(i)), 0)
                m_AddinDescCol.Add(addindesc, addindesc.Id)
            Next i

            REGQUANEVEL = "Software\QuaneVel\"
            '=== Read modern QuaneVel installation ===
            secarr = clsRegistry.EnumerateSections(Registry.LocalMachine, REGQUANEVEL & "\" & CPWADDIN)
            If secarr Is Nothing Then
                secarr = New Collection
            End If

            Dim addinveraktnum As Long
            addinveraktnum = APPMAJOR
            addinveraktnum = addinveraktnum * 1000 + APPMINOR
            addinveraktnum = addinveraktnum * 1000 + APPREVISION
            addinveraktnum = addinveraktnum * 1000 + APPMINORREVISION

            Dim objaddinversion As String
            Dim addinkey As String
            Dim tmpaddinveraktnum As Long
            Dim arraccessderniedcounter As Integer
            Dim matchaddcol As New clsCollection
            Dim j As Integer
            For i = 1 To secarr.Count
                ' The Id is the section's Key value, or the section name when that value is
                ' absent.
                addinkey = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, REGQUANEVEL & "\" & CPWADDIN, CStr(secarr.Item(i)), CPWADDIN_KEY, secarr.Item(i)))
                ' Ids already found in the first location win; the second location only
                ' contributes new ones.
                If m_AddinDescCol.Item(addinkey) Is Nothing Then
                    ' decide if "lower" route is ok -> e.g. ignore deinstalled stuff -> not with registry 
                    objaddinversion = CStr(clsRegistry.GetRegValue(Registry.LocalMachine, REGQUANEVEL & "\" & CPWADDIN, CStr(secarr.Item(i)), CPWADDIN_VERSION, ""))
                    If Not objaddinversion = "" Then
                        tmpaddinveraktnum = 0
                        arraccessderniedcounter = 0
                        Do
                            Try
                                tmpaddinveraktnum = tmpaddinveraktnum * 1000 + Val(clsStringUtil.NextString(objaddinversion, "."))
                            Catch exp As Exception
                                tmpaddinveraktnum = -1
                                Exit Do
                            End Try
                            arraccessderniedcounter = arraccessderniedcounter + 1
                            If arraccessderniedcounter > 3 Then
                                Exit Do
                            End If
                        Loop
                        If Not objaddinversion = "" Then
                            tmpaddinveraktnum = -1
                        End If
                    Else
                        ' An addin without a version value is treated as matching the application
                        ' version.
                        tmpaddinveraktnum = addinveraktnum
                    End If
                    'do not load alpha/beta addins
                    If tmpaddinveraktnum >= 0 And addinveraktnum >= tmpaddinveraktnum Then
                        ' Several sections may share one Id. The earlier match is replaced only by
                        ' a strictly higher version; otherwise the current section is dropped by
                        ' setting -1.
                        For j = 1 To matchaddcol.Count
                            addindesc = matchaddcol.Item(j)
                            If addindesc.Id = addinkey Then
                                'to handle correctly the minor and minorrevision number
                                If tmpaddinveraktnum > addindesc.VersionNumber Then
                                    matchaddcol.Remove(j)
                                Else
                                    tmpaddinveraktnum = -1
                                End If
                                Exit For
                            End If
                        Next
                        If tmpaddinveraktnum > 0 Then
                            addindesc = New clsAddinDesc(addinkey, REGQUANEVEL, CStr(secarr.Item(i)), tmpaddinveraktnum)
                            matchaddcol.Add(addindesc)
                        End If
                    End If
                End If
            Next i
            ' Surviving second-location matches are added last, one per Id, so their keys cannot
            ' collide with first-location entries.
            For i = 1 To matchaddcol.Count
                addindesc = matchaddcol.Item(i)
                m_AddinDescCol.Add(addindesc, addindesc.Id)
            Next i
        End If
        GetAddinDescriptions = m_AddinDescCol
    End Function
End Module
