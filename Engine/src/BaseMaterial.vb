''' <summary>
''' The base of every material.
''' </summary>
Public Class BaseMaterial

	''' <summary>
	''' Called before a mesh is drawn with this material, so it can set its shader values.
	''' </summary>
	Public Overridable Sub OnBeginDraw(context As DrawContext)

	End Sub
End Class
