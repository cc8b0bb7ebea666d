Imports Microsoft.Xna.Framework

''' <summary>
''' The transforms of the current draw, from which shader values are given by their semantic.
''' </summary>
Public Class DrawContext
	Public World As Matrix
	Public View As Matrix
	Public Projection As Matrix

	Public Function GetValueBySemantic(semantic As KnownSemantics) As Object
		If semantic = KnownSemantics.WorldViewProjection Then Return World * View * Projection
		Return Nothing
	End Function
End Class
