' Declares a window contract with write-only UI type, type info and descriptor source properties,
' plus a three-value profile dialog enum.
Imports PWID
Public Interface IPWPOWindow
	WriteOnly Property UiTyp() As QuaneVelEnumUserinterfaceType
	WriteOnly Property TypInfo() As String
	WriteOnly Property Source() As IQuaneVelDescriptor
End Interface

Public Enum ProfileDialogType
	prfdAddModify
	prfdLoad
	prfdRenameDelete
End Enum
