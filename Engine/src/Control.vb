''' <summary>
''' A GUI element that is updated and drawn once a frame.
''' </summary>
Public Class Control
	Implements Core.IBaseComponent
	Implements Core.IUpdatable
	Implements Engine.IDrawable

	Public Overridable Sub Update(timeElapsed As System.Nullable(Of Double), totalTimeElapsed As System.Nullable(Of Double)) Implements Core.IUpdatable.Update

	End Sub

	Public Overridable Sub Draw(context As DrawContext, timeElapsed As System.Nullable(Of Double), totalTimeElapsed As System.Nullable(Of Double)) Implements Engine.IDrawable.Draw

	End Sub
End Class
