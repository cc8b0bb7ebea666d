''' <summary>
''' A control that holds child controls and passes each frame's update and draw to them in order.
''' </summary>
Public Class ControlContainer
	Inherits Control

	''' <summary>
	''' Set by the Window whose Root this container is.
	''' </summary>
	Friend _isRootContainer As Boolean

	Public ReadOnly Property Controls As New List(Of Control)

	Public Overrides Sub Update(timeElapsed As System.Nullable(Of Double), totalTimeElapsed As System.Nullable(Of Double))
		For Each c In Controls
			c.Update(timeElapsed, totalTimeElapsed)
		Next
	End Sub

	Public Overrides Sub Draw(context As DrawContext, timeElapsed As System.Nullable(Of Double), totalTimeElapsed As System.Nullable(Of Double))
		For Each c In Controls
			c.Draw(context, timeElapsed, totalTimeElapsed)
		Next
	End Sub
End Class
