' Carries a mouse button with the scroll wheel's value and delta as event data, set once by a
' constructor in this assembly.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Input

Public Class MouseEventArgs
	Inherits EventArgs

	''' <summary>
	''' sv becomes ScrollWheelValue and sd becomes ScrollWheelDelta; _bt is Friend, so same-assembly
	''' code can still change the button afterwards.
	''' </summary>
	Friend Sub New(_button As MouseButton, sv As Integer, sd As Integer)
		_bt = _button
		_swv = sv
		_swd = sd
	End Sub

	Friend _bt As MouseButton

	Public ReadOnly Property Button As MouseButton
		Get
			Return _bt
		End Get
	End Property

	Private _swv As Integer
	Private _swd As Integer

	Public ReadOnly Property ScrollWheelValue As Integer
		Get
			Return _swv
		End Get
	End Property

	Public ReadOnly Property ScrollWheelDelta As Integer
		Get
			Return _swd
		End Get
	End Property

	''' <summary>Позиция относительно указанного контейнера</summary>
	Public Function GetPosition(relativeTo As Control) As Vector2
		Return New Vector2
	End Function

End Class
