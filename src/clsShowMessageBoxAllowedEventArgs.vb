' Carries one message-box request from the code that raises it to a receiver. The source, text,
' title and message type are fixed at construction. Allowed, Handled and MessageReturn stay
' writable, so the receiver can refuse the box, mark it as dealt with, or put its own result in
' place. If no receiver changes anything, the request reads as allowed and unhandled, and
' MessageReturn is still the value the caller passed in.
Option Strict On

Imports PWUtil4

Public Class clsShowMessageBoxAllowedEventArgs
       Inherits clsBase
	Implements PWID.IShowMessageBoxAllowedEventArgs
	''' <summary>
	''' Starts True, so the box counts as permitted unless a receiver sets this False; Handled
	''' likewise starts False.
	''' </summary>
	Private m_Allowed As Boolean = True
	Private m_Handled As Boolean = False
	Private m_Source As PWID.IQuaneVelDescriptor = Nothing
       Private m_Message As String
       ''' <summary>
       ''' Holds the constructor's value until a receiver overwrites it through MessageReturn, so
       ''' the value read back after the event may differ from the one passed in.
       ''' </summary>
       Private m_MessageReturn As PWID.QuaneVelEnumMessageReturn
       Private m_Title As String
       Private m_Typ As PWID.QuaneVelEnumMessageTypes

	Public Sub New(ByVal source As PWID.IQuaneVelDescriptor, ByVal message As String, _
                 ByVal messagereturn As PWID.QuaneVelEnumMessageReturn, ByVal title As String, _
        ByVal typ As PWID.QuaneVelEnumMessageTypes)
		m_Source = source
           m_Message = message
           m_MessageReturn = messagereturn
           m_Title = title
           m_Typ = typ
       End Sub

       ''' <summary>
       ''' Clears only the source reference and returns True without calling the base Dispose;
       ''' message, title, return value and both flags stay readable afterwards.
       ''' </summary>
       Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
           m_Source = Nothing
           Return True
       End Function

       Public Property Allowed() As Boolean Implements PWID.IShowMessageBoxAllowedEventArgs.Allowed
           Get
               Allowed = m_Allowed
           End Get
           Set(ByVal Value As Boolean)
               m_Allowed = Value
           End Set
       End Property

       Public Property Handled() As Boolean Implements PWID.IShowMessageBoxAllowedEventArgs.Handled
           Get
               Handled = m_Handled
           End Get
           Set(ByVal Value As Boolean)
               m_Handled = Value
           End Set
       End Property

       Public ReadOnly Property Source() As PWID.IQuaneVelDescriptor Implements PWID.IShowMessageBoxAllowedEventArgs.Source
           Get
               Source = m_Source
           End Get
       End Property

       ReadOnly Property [Message]() As String Implements PWID.IShowMessageBoxAllowedEventArgs.Message
           Get
               [Message] = m_Message
           End Get
       End Property

       Public Property MessageReturn() As PWID.QuaneVelEnumMessageReturn Implements PWID.IShowMessageBoxAllowedEventArgs.MessageReturn
           Get
               MessageReturn = m_MessageReturn
           End Get
           Set(ByVal Value As PWID.QuaneVelEnumMessageReturn)
               m_MessageReturn = Value
           End Set
       End Property

       ReadOnly Property Title() As String Implements PWID.IShowMessageBoxAllowedEventArgs.Title
           Get
               Title = m_Title
           End Get
       End Property

       ReadOnly Property Typ() As PWID.QuaneVelEnumMessageTypes Implements PWID.IShowMessageBoxAllowedEventArgs.Typ
           Get
               Typ = m_Typ
           End Get
       End Property
   End Class
