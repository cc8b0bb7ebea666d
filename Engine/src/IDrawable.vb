''' <summary>
''' Drawn once a frame with the context that holds the current transforms.
''' </summary>
Public Interface IDrawable
	Sub Draw(context As DrawContext, timeElapsed As System.Nullable(Of Double), totalTimeElapsed As System.Nullable(Of Double))
End Interface
