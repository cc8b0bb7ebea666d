Imports Xunit

Public Class CountingControl
	Inherits Engine.Control

	Public Updates As Integer
	Public Draws As Integer

	Public Overrides Sub Update(timeElapsed As Double?, totalTimeElapsed As Double?)
		Updates += 1
	End Sub

	Public Overrides Sub Draw(context As Engine.DrawContext, timeElapsed As Double?, totalTimeElapsed As Double?)
		Draws += 1
	End Sub
End Class

Public Class WindowTests

	<Fact>
	Public Sub FrameReachesTheControlsThroughTheRootAndNamedComponentsCanBeRemoved()
		Dim counter As New CountingControl
		Dim root As New Engine.ControlContainer
		root.Controls.Add(counter)
		Dim window As New Engine.Window
		window.Root = root
		Dim other As New CountingControl
		window.AddComponent("other", other)

		window.Update(0.016, 1.0)
		window.Draw(New Engine.DrawContext, 0.016, 1.0)

		Assert.Equal(1, counter.Updates)
		Assert.Equal(1, counter.Draws)
		Assert.Same(root, window(0))
		Assert.Contains(other, window.Components)
		window.RemoveComponent("other")
		Assert.DoesNotContain(other, window.Components)
		Assert.Equal(1, window.Components.Count)
	End Sub

	<Fact>
	Public Sub NothingDuplicatesAndUnknownNamesChangeNothing()
		Dim window As New Engine.Window
		window.Root = New Engine.ControlContainer
		Dim other As New CountingControl
		window.AddComponent("other", other)

		window.AddComponent(Nothing)
		window.AddComponent(other)
		window.RemoveComponent("unknown")

		Assert.Equal(2, window.Components.Count)
		Assert.Same(other, window(1))
	End Sub

	<Fact>
	Public Sub SettingTheRootKeepsComponentsAddedBeforeItAndClearingItStoresNoEmptyEntry()
		Dim window As New Engine.Window
		Dim other As New CountingControl
		window.AddComponent(other)
		Dim root As New Engine.ControlContainer
		window.Root = root

		Assert.Equal({root, other}, window.Components)
		window.Root = Nothing
		Assert.Equal({other}, window.Components)
	End Sub
End Class
