' Carries a request to open a window for a source descriptor, identified by a user-interface type
' and a type-info string fixed at construction. A receiver may clear Allowed to refuse the request
' or set Handled, and the raiser reads both back afterwards.
Option Strict On

Imports PWUtil4

Public Class clsShowWindowAllowedEventArgs
       Inherits clsBase
	Implements PWID.IShowWindowAllowedEventArgs
	''' <summary>
	''' Starts True while Handled starts False, so an unanswered request stays permitted.
	''' </summary>
	Private m_Allowed As Boolean = True
	Private m_Handled As Boolean = False
	Private m_Source As PWID.IQuaneVelDescriptor = Nothing
	Private m_UiTyp As PWID.QuaneVelEnumUserinterfaceType
	Private m_TypInfo As String

	''' <summary>
	''' The type and type-info string are stored exactly as passed, so a Nothing or empty type info
	''' reaches the receiver unchanged.
	''' </summary>
	Public Sub New(ByVal source As PWID.IQuaneVelDescriptor, ByVal uityp As PWID.QuaneVelEnumUserinterfaceType, ByVal typinfo As String)
		m_Source = source
		m_UiTyp = uityp
		m_TypInfo = typinfo
	End Sub

       ''' <summary>
       ''' Drops only the source reference and returns True; the base Dispose is not called, so the
       ''' flags and type data remain readable.
       ''' </summary>
       Protected Overrides Function Dispose(ByVal disposing As Boolean) As Boolean
           m_Source = Nothing
           Return True
       End Function

       Public Property Allowed() As Boolean Implements PWID.IShowWindowAllowedEventArgs.Allowed
           Get
               Allowed = m_Allowed
           End Get
           Set(ByVal Value As Boolean)
               m_Allowed = Value
           End Set
       End Property

	Public Property Handled() As Boolean Implements PWID.IShowWindowAllowedEventArgs.Handled
		Get
			Handled = m_Handled
		End Get
		Set(ByVal Value As Boolean)
			m_Handled = Value
		End Set
	End Property

	Public ReadOnly Property Source() As PWID.IQuaneVelDescriptor Implements PWID.IShowWindowAllowedEventArgs.Source
		Get
			Source = m_Source
		End Get
	End Property

	Public ReadOnly Property TypInfo() As String Implements PWID.IShowWindowAllowedEventArgs.TypInfo
		Get
			TypInfo = m_TypInfo
		End Get
	End Property

	Public ReadOnly Property UiTyp() As PWID.QuaneVelEnumUserinterfaceType Implements PWID.IShowWindowAllowedEventArgs.UiTyp
		Get
			UiTyp = m_UiTyp
		End Get
	End Property
End Class
