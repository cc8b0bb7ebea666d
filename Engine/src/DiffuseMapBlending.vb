''' <summary>
''' How the top diffuse map is blended over the bottom one.
''' </summary>
Public Enum DiffuseMapBlending
	Normal
	Add
	Multiply
End Enum
