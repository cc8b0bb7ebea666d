' Binds a compiled effect's matViewProjection and bShowClamped parameters. Initialize looks them
' up once the shader is set, and each draw pushes the context's world-view-projection value before
' the mesh is drawn.
Option Strict Off

Imports Core
Imports Microsoft.Xna.Framework.Graphics

Namespace ShaderMaterials

Public Class Material
	Inherits ShaderMaterial

	Private _matViewProjection As EffectParameter
	Private _bShowClamped As EffectParameter

	''' <summary>
	''' Valid only after SetShader, because the parameter handle is fetched in Initialize.
	''' </summary>
	Public Overridable Property bShowClamped As Boolean
		Get
			Return _bShowClamped.GetValueBoolean
		End Get
		Set(value As Boolean)
			_bShowClamped.SetValue(value)
		End Set
	End Property

	Public Overrides Sub OnBeginDraw(context As DrawContext)
		MyBase.OnBeginDraw(context)
		_matViewProjection.SetValue(context.GetValueBySemantic(KnownSemantics.WorldViewProjection))
	End Sub

	Protected Overrides Sub Initialize()
		MyBase.Initialize()
		_matViewProjection = Me._shader.Parameters("matViewProjection")
		_bShowClamped = Me._shader.Parameters("bShowClamped")
	End Sub
End Class
End Namespace
