' Carries a request to show a non-modal progress window. The source descriptor and title are fixed
' at construction, while Allowed and Handled can be changed by a receiver and read back by the
' raiser.
Option Strict On

Imports PWUtil4

Public Class clsShowNonModalProgressWindowEventArgs
       Inherits clsBase
	Implements PWID.IShowNonModalProgressWindowEventArgs
	''' <summary>
	''' With these defaults, a request nobody answers leaves the window permitted and not handled.
	''' </summary>
	Private m_Allowed As Boolean = True
       Private m_Handled As Boolean = False
       Private m_Source As PWID.IQuaneVelDescriptor = Nothing
       Private m_Title As String

	Public Sub New(ByVal source As PWID.IQuaneVelDescriptor, ByVal title As String)
		m_Source = source
		m_Title = title
	End Sub

       ''' <summary>
       ''' Releases only the source reference and returns True without calling the base Dispose;
       ''' Title and both flags keep their values.
       ''' </summary>
       Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
           m_Source = Nothing
           Return True
       End Function

       Public Property Allowed() As Boolean Implements PWID.IShowNonModalProgressWindowEventArgs.Allowed
           Get
               Allowed = m_Allowed
           End Get
           Set(ByVal Value As Boolean)
               m_Allowed = Value
           End Set
       End Property

       Public Property Handled() As Boolean Implements PWID.IShowNonModalProgressWindowEventArgs.Handled
           Get
               Handled = m_Handled
           End Get
           Set(ByVal Value As Boolean)
               m_Handled = Value
           End Set
       End Property

       Public ReadOnly Property Source() As PWID.IQuaneVelDescriptor Implements PWID.IShowNonModalProgressWindowEventArgs.Source
           Get
               Source = m_Source
           End Get
       End Property

       ReadOnly Property Title() As String Implements PWID.IShowNonModalProgressWindowEventArgs.Title
           Get
               Title = m_Title
           End Get
       End Property
   End Class
