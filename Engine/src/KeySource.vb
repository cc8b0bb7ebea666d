Imports Core
Imports Microsoft.Xna.Framework.Input

Public Class KeySource
	Implements Core.IValueSource(Of Single)

	Private _maps As List(Of keyMap)

	Public Sub New()
		_maps = New List(Of keyMap)
	End Sub

	Public ReadOnly Property Maps As List(Of keyMap)
		Get
			Return _maps
		End Get
	End Property

	''' <summary>
	''' Each call reads the keyboard once and advances every map, so several calls per frame advance
	''' the maps several times.
	''' </summary>
	Public Function GetValue() As Single Implements Core.IValueSource(Of Single).GetValue
		_currentKeyState = Keyboard.GetState()
		' Nothing for a Single is 0, so the result is the sum of every map's accumulated value.
		Dim f As Single = Nothing
		For Each m In _maps
			UpdateMap(m)
			f += m.current
		Next
		_previousKeyState = _currentKeyState
		Return f
	End Function

	Public Function GetValue(destination As Object) As Single Implements Core.IValueSource(Of Single).GetValue
		Return GetValue()
	End Function

	Public Function GetValue(destination As Object, destinationProperty As String) As Single Implements Core.IValueSource(Of Single).GetValue
		Return GetValue()
	End Function

	Private Sub UpdateMap(map As keyMap)
		' A map grows only while its key was down on both this call and the previous one, and
		' stays within minValue and maxValue. With Speed 0.5 and maxValue 1, held calls give 0.5, 1, 1.
		If (_previousKeyState.IsKeyDown(map.key) And _currentKeyState.IsKeyDown(map.key)) Then
			map.current = Math.Min(Math.Max(map.current + map.Speed, map.minValue), map.maxValue)
		End If
	End Sub

	Private _previousKeyState As KeyboardState
	Private _currentKeyState As KeyboardState
End Class

Public Class keyMap
	Public Speed As Single
	Public minValue As Single
	Public maxValue As Single
	Public key As Keys
	Friend current As Single
End Class
