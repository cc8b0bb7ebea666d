Public Enum MouseButton
	Left
	Middle
	Right
End Enum
