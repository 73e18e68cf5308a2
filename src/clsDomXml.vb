Option Strict Off
Option Explicit On
Imports MSXML2
''' <summary>
''' Wraps one MSXML document that shares the XmlSchemas cache with every other instance.
''' </summary>
Friend Class clsDomXml
    '--- speicher lokales XML DOM
    Private clsDom As DOMDocument

    '--- konstante
    Const E_FAIL As Integer = &H80004005

    ''' <summary>
    ''' Setting parses at once; on success DomObj holds the loaded document.
    ''' </summary>
    Public WriteOnly Property XmlStream() As String
        Set(ByVal Value As String)
            '================================================================='
            ' Load the Xml stream and load tht XML dom
            '================================================================='

            Dim strLastNamespace As String

            ' error tolerance
            strLastNamespace = ""

            ' Retries the load after each new schema is added. A retry happens only once per
            ' distinct url, so the loop always ends.
            Do
                With clsDom
                    .loadXML(Value)

                    If .parseError.errorCode = 0 Then
                        Exit Do
                    
                    ' The same url failing twice falls to the error branch below instead of
                    ' looping.
                    ElseIf .parseError.errorCode = -2146697210 And strLastNamespace <> .parseError.url Then
            
                        ' found a new namespace --- add it to the schema cache and try again
                        strLastNamespace = .parseError.url
                        
                        ' try xsd file (may fails if already defined)
                        On Error Resume Next
                        ' Errors are ignored here, for example a schema added twice or a missing
                        ' xsd. If the file is missing, the next pass fails with the same url and
                        ' ends in the error branch.
                        XmlSchemas.add("x-schema:" & .parseError.url, QuaneVel.XMLSchemaPath & .parseError.url)
                        
                        ' show user that xsd file was not found
                        If Err.Number <> 0 Then ShowMessage(MSG_XMLSCHEMA_NOT_FOUND, QuaneVelEnumMessageTypes.Critical, 0, QuaneVel.XMLSchemaPath & .parseError.url)
                        On Error GoTo 0
                        
                        ' update target namespace and try again
                        .schemas = XmlSchemas
            
            
                    ElseIf .parseError.errorCode <> 0 Then
                        MsgBox("XML Parser Error" & vbCrLf & vbCrLf & _
                            "Error: " & Hex(.parseError.errorCode) & vbCrLf & _
                            "Source: " & .parseError.srcText & vbCrLf & _
                            "Desc: " & .parseError.reason & vbCrLf & _
                            "File: " & .parseError.url, MsgBoxStyle.Information)
                        
                        ' The setter fails for the caller only after the user has seen the
                        ' message.
                        Err.Raise(E_FAIL)
                        Exit Do
                        
                    End If
                End With
            Loop
        End Set
    End Property

    Public ReadOnly Property DomObj() As DOMDocument
        Get
            DomObj = clsDom
        End Get
    End Property
    ''' <summary>
    ''' The cache is created once and shared, so schemas added by one load serve later instances.
    ''' </summary>
    Sub New()

        ' init container-XML
        If XmlSchemas Is Nothing Then XmlSchemas = New XMLSchemaCache
        clsDom = New DOMDocument
        With clsDom
            ' Assigned before any load so that validation can use the cached schemas.
            .schemas = XmlSchemas
        End With
    End Sub

End Class
