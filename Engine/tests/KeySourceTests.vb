Imports Microsoft.Xna.Framework.Input
Imports Xunit

Public Class KeySourceTests

	<Fact>
	Public Sub HeldKeyGrowsItsMapFromTheSecondReadUpToItsMaximumAndStopsWhenReleased()
		Dim source As New Engine.KeySource
		source.Maps.Add(New Engine.keyMap With {.key = Keys.A, .Speed = 0.5F, .maxValue = 1.0F})
		source.Maps.Add(New Engine.keyMap With {.key = Keys.D, .Speed = 2.0F})

		Keyboard.SetState(New KeyboardState(Keys.A))
		Dim reads As New List(Of Single)
		For i = 1 To 4
			reads.Add(source.GetValue())
		Next
		Assert.Equal(New Single() {0F, 0.5F, 1.0F, 1.0F}, reads)

		Keyboard.SetState(New KeyboardState())
		Assert.Equal(1.0F, source.GetValue())
		Assert.Equal(1.0F, source.GetValue())
	End Sub
End Class
