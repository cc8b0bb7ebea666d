' Carries one keyboard key and its Alt, Ctrl and Shift flags as read-only event data, filled only
' by a constructor in this assembly.
Imports Microsoft.Xna.Framework.Input

Public Class KeyboardEventArgs
	Inherits EventArgs

	Private _key As Keys = Keys.K
	Private _alt As Boolean
	Private _ctrl As Boolean
	Private _shift As Boolean

	Public ReadOnly Property Key() As Keys
		Get
			Return Me._key
		End Get
	End Property

	Public ReadOnly Property Alt As Boolean
		Get
			Return Me._alt
		End Get
	End Property

	Public ReadOnly Property Shift As Boolean
		Get
			Return Me._shift
		End Get
	End Property

	Public ReadOnly Property Ctrl As Boolean
		Get
			Return Me._ctrl
		End Get
	End Property

	''' <summary>
	''' Flags are taken by position as Alt, Ctrl, Shift; any other count, including none, leaves all
	''' three False.
	''' </summary>
	Friend Sub New(k As Keys, ParamArray acs As Boolean())
		Me._key = k
		Select Case acs.Length
			Case 1
				Me._alt = acs(0)
			Case 2
				Me._alt = acs(0)
				Me._ctrl = acs(1)
			Case 3
				Me._alt = acs(0)
				Me._ctrl = acs(1)
				Me._shift = acs(2)
		End Select
	End Sub
End Class
