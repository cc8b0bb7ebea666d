''' <summary>
''' The shader value semantics that a DrawContext gives.
''' </summary>
Public Enum KnownSemantics
	WorldViewProjection
End Enum
