' Wraps one XNA Effect as a material. Both SetShader overloads store or build the effect, run the
' overridable Initialize hook, and then mark the material initialized. DrawMesh binds that effect
' to every mesh part and draws the mesh.
Imports Microsoft.Xna.Framework.Graphics

Public Class ShaderMaterial
	Inherits BaseMaterial

	Public Sub New()
		Me._init = False
	End Sub

	Public Sub SetShader(shader As Effect)
		Me._shader = shader
		Initialize()
		Me._init = True
	End Sub

	Public Sub SetShader(device As GraphicsDevice, effectData As Byte())
		Me._shader = New Effect(device, effectData, CompilerOptions.None, Nothing)
		Initialize()
		Me._init = True
	End Sub

	Protected Overridable Sub Initialize()

	End Sub

	Public Overridable Sub DrawMesh(context As DrawContext, mesh As ModelMesh)
		OnBeginDraw(context)
		' Parameters set in OnBeginDraw are pushed to the effect before the parts draw with it.
		Me._shader.CommitChanges()
		For i = 0 To mesh.MeshParts.Count - 1
			mesh.MeshParts(i).Effect = _shader
		Next
		mesh.Draw()
	End Sub

	Protected _shader As Effect
	Private _init As Boolean = False

	Public ReadOnly Property Initialized As Boolean
		Get
			Return Me._init
		End Get
	End Property
End Class
