' Declares a kernel contract whose one member removes a window by string id and returns a Boolean.
Imports PWID

Interface IPWPOUIKernel
	Function RemoveWindow(ByVal id As String) As Boolean
End Interface
