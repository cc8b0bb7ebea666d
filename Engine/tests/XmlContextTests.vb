Imports System.Xml.Linq
Imports Core
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics
Imports Xunit

Public Class Holder
	Implements IPersistable

	Public Name As String
	Public Child As Holder
	Public Items As New List(Of IPersistable)
	Public Position As Vector3
	Public Transform As Matrix
	Public Bounds As BoundingBox
	Public Tint As Color
	Public Weights As New List(Of Single)
	Public Extra As XElement

	Public Property UniqueID As Guid Implements IPersistable.UniqueID

	Public Sub Save(context As PersistenceContext) Implements IPersistable.Save
		context.CurrentType = Me.GetType()
		context.TypeVersion = 1
		context.Write("Name", Name)
		context.Write("Child", Child)
		context.Write("Items", Items)
		context.Write("Position", Position)
		context.Write("Transform", Transform)
		context.Write("Bounds", Bounds)
		context.Write("Tint", Tint)
		context.Write("Weights", Weights)
		If Extra IsNot Nothing Then context.Write("Extra", Extra)
	End Sub

	Public Sub Load(context As PersistenceContext) Implements IPersistable.Load
		Name = context.ReadString("Name")
		If context.CheckExists("Child") Then Child = context.ReadIPersistable("Child")
		Items = context.ReadIPersistableSet("Items").ToList()
		Position = context.ReadVector3("Position")
		Transform = context.ReadMatrix("Transform")
		Bounds = context.ReadBoundingBox("Bounds")
		Tint = context.ReadColor("Tint")
		Weights = context.ReadSingleSet("Weights").ToList()
		If context.CheckExists("Extra") Then Extra = context.ReadXElement("Extra")
	End Sub
End Class

Public Class XmlContextTests

	Public Class NestedHolder
		Inherits Holder
	End Class

	<Fact>
	Public Sub ObjectGraphRoundTrips()
		Dim saved As New Holder With {
			.Name = "top",
			.Child = New Holder With {.Name = "nested"},
			.Position = New Vector3(1.5F, -2, 3),
			.Transform = New Matrix(1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16.5F),
			.Bounds = New BoundingBox(New Vector3(-1, -2, -3), New Vector3(4, 5, 6)),
			.Tint = New Color(10, 20, 30, 255),
			.Weights = New List(Of Single) From {0.25F, -1, 8},
			.Extra = <note kind="a"><b/></note>}
		saved.Items.Add(New Holder With {.Name = "first"})
		saved.Items.Add(New NestedHolder With {.Name = "second"})
		Dim root As New XElement("Root")
		saved.Save(New Engine.XmlContext(root))

		Assert.Equal(GetType(Holder).FullName, root.Name.LocalName)
		Assert.Equal(GetType(Holder).FullName, root.Element("Child").Elements.Single.Name.LocalName)
		Dim loaded As New Holder
		loaded.Load(New Engine.XmlContext(root))

		Assert.Equal("nested", loaded.Child.Name)
		Assert.Equal({"first", "second"}, loaded.Items.Cast(Of Holder).Select(Function(h) h.Name))
		Assert.IsType(Of NestedHolder)(loaded.Items(1))
		Assert.Equal(saved.Position, loaded.Position)
		Assert.Equal(saved.Transform, loaded.Transform)
		Assert.Equal(saved.Bounds, loaded.Bounds)
		Assert.Equal(saved.Tint, loaded.Tint)
		Assert.Equal(saved.Weights, loaded.Weights)
		Assert.True(XNode.DeepEquals(saved.Extra, loaded.Extra))
	End Sub

	<Fact>
	Public Sub MissingMembersAndUnknownTypesAreReported()
		Dim root As New XElement("Root")
		Dim context As New Engine.XmlContext(root)
		Dim saved As New Holder With {.Name = "top"}
		saved.Save(context)
		Assert.False(context.CheckExists("Extra"))
		Assert.True(context.CheckExists("Items"))

		Dim unknown = <Root><Child><No.Such.Type/></Child></Root>
		Assert.Throws(Of KeyNotFoundException)(Function() New Engine.XmlContext(unknown).ReadIPersistable("Child"))
	End Sub
End Class
