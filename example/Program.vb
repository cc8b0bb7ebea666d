Imports System.Text
Imports System.Xml.Linq
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input

<Design.Plugin>
Public Class Greeting
	Inherits Engine.Control

	Public Overrides Sub Update(timeElapsed As Double?, totalTimeElapsed As Double?)
		Console.WriteLine("  Greeting.Update at {0} s", totalTimeElapsed)
	End Sub

	Public Overrides Sub Draw(context As Engine.DrawContext, timeElapsed As Double?, totalTimeElapsed As Double?)
		Console.WriteLine("  Greeting.Draw at {0} s", totalTimeElapsed)
	End Sub
End Class

Public Class Score
	Implements Core.IPersistable

	Public Player As String
	Public Points As Integer
	Public Property UniqueID As Guid Implements Core.IPersistable.UniqueID

	Public Sub Save(context As Core.PersistenceContext) Implements Core.IPersistable.Save
		context.CurrentType = Me.GetType()
		context.Write("Player", Player)
		context.Write("Points", Points)
	End Sub

	Public Sub Load(context As Core.PersistenceContext) Implements Core.IPersistable.Load
		Player = context.ReadString("Player")
		Points = context.ReadInteger("Points")
	End Sub
End Class

Module Program
	Sub Main()
		Console.WriteLine("1. Window: one frame")
		Dim window As New Engine.Window
		window.Root = New Engine.ControlContainer
		window.Root.Controls.Add(New Greeting)
		window.Update(0.016, 0.016)
		window.Draw(New Engine.DrawContext, 0.016, 0.016)

		Console.WriteLine("2. XmlContext: save and load")
		Dim root As New XElement("Root")
		Dim saved As New Score With {.Player = "Ada", .Points = 42}
		saved.Save(New Engine.XmlContext(root))
		Console.WriteLine("  " & root.ToString())
		Dim loaded As New Score
		loaded.Load(New Engine.XmlContext(root))
		Console.WriteLine("  loaded: {0} has {1} points", loaded.Player, loaded.Points)

		Console.WriteLine("3. ShaderMaterials.Material: draw a mesh")
		Dim material As New Engine.ShaderMaterials.Material
		material.SetShader(New GraphicsDevice, Encoding.UTF8.GetBytes("float4x4 matViewProjection : WorldViewProjection; bool bShowClamped;"))
		Dim mesh As New ModelMesh(New ModelMeshPart)
		Dim context As New Engine.DrawContext With {
			.World = New Matrix(2, 0, 0, 0, 0, 2, 0, 0, 0, 0, 2, 0, 0, 0, 0, 1),
			.View = New Matrix(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 1, 2, 3, 1),
			.Projection = New Matrix(1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1)}
		material.DrawMesh(context, mesh)
		Dim m As Matrix = mesh.MeshParts(0).Effect.Parameters("matViewProjection").GetValueMatrix
		Console.WriteLine("  matViewProjection rows: ({0} {1} {2} {3}) ({4} {5} {6} {7}) ({8} {9} {10} {11}) ({12} {13} {14} {15})",
			m.M11, m.M12, m.M13, m.M14, m.M21, m.M22, m.M23, m.M24, m.M31, m.M32, m.M33, m.M34, m.M41, m.M42, m.M43, m.M44)

		Console.WriteLine("4. KeySource: W held, Speed 0.5, maxValue 1")
		Dim throttle As New Engine.KeySource
		throttle.Maps.Add(New Engine.keyMap With {.key = Keys.W, .Speed = 0.5F, .maxValue = 1.0F})
		Keyboard.SetState(New KeyboardState(Keys.W))
		For frame = 1 To 4
			Console.WriteLine("  frame {0}: {1}", frame, throttle.GetValue())
		Next

		Console.WriteLine("5. Design: plugins and services")
		For Each t In GetType(Program).Assembly.GetTypes()
			If t.GetCustomAttributes(GetType(Design.PluginAttribute), False).Length > 0 Then Console.WriteLine("  plugin: " & t.FullName)
		Next
		Dim service = New Design.DesignEnvironment().GetService(Of IFormatProvider)()
		Console.WriteLine("  IFormatProvider service: {0}", If(service Is Nothing, "none offered", service.ToString()))
	End Sub
End Module
