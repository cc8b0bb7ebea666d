' Describes a model's surface through diffuse, specular and emissive colors and a specular level,
' plus five texture units. Each of the four values comes either from a stored field or from an
' attached value source. Each getter checks its source first, and each setter stores a direct
' value and detaches the source. The texture units are created once with the material and exposed
' read-only, so callers configure them in place rather than replacing them.
Imports Microsoft.Xna.Framework.Graphics

''' <summary>
''' есть много вариантов что реализовать в материале
''' </summary>
Public Class ModelMaterial
	Inherits BaseMaterial

	'input
	Public DiffuseColorSource As Core.IValueSource(Of Color)
	Public SpecularColorSource As Core.IValueSource(Of Color)
	Public EmissiveColorSource As Core.IValueSource(Of Color)
	Public SpecularLevelSource As Core.IValueSource(Of Single)

	'direct value
	Private _EmissiveColor As Color = Color.Black
	Private _SpecularLevel As Single = 0.5F
	Private _SpecularColor As Color = Color.White
	Private _DiffuseColor As Color = Color.Black

	Public Property DiffuseColor As Color
		Get
			' An attached source takes priority over the stored field and is queried with this
			' material and the property name, so one source object can tell which property it is
			' serving; otherwise the stored field, Black by default, is returned.
			Return If(DiffuseColorSource Is Nothing, _DiffuseColor, DiffuseColorSource.GetValue(Me, "DiffuseColor"))
		End Get
		Set(value As Color)
			_DiffuseColor = value
			' Assigning a direct value detaches the source, since the getter would otherwise keep
			' returning the source's value and hide this one.
			DiffuseColorSource = Nothing
		End Set
	End Property

	Public Property SpecularColor As Color
		Get
			Return If(SpecularColorSource Is Nothing, _SpecularColor, SpecularColorSource.GetValue(Me, "SpecularColor"))
		End Get
		Set(value As Color)
			_SpecularColor = value
			SpecularColorSource = Nothing
		End Set
	End Property

	Public Property EmissiveColor As Color
		Get
			Return If(EmissiveColorSource Is Nothing, _EmissiveColor, EmissiveColorSource.GetValue(Me, "EmissiveColor"))
		End Get
		Set(value As Color)
			_EmissiveColor = value
			EmissiveColorSource = Nothing
		End Set
	End Property

	Public Property SpecularLevel As Single
		Get
			Return If(SpecularLevelSource Is Nothing, _SpecularLevel, SpecularLevelSource.GetValue(Me, "SpecularLevel"))
		End Get
		Set(value As Single)
			_SpecularLevel = value
			SpecularLevelSource = Nothing
		End Set
	End Property

	'TextureMaps
	Private ReadOnly _Diffuse1Map As New TextureUnit
	Private ReadOnly _Diffuse2Map As New TextureUnit
	Private ReadOnly _SpecularMap As New TextureUnit
	Private ReadOnly _NormalMap As New TextureUnit
	Private ReadOnly _EnvironmentMap As New TextureUnit

	Public ReadOnly Property Diffuse1Map As TextureUnit
		Get
			Return _Diffuse1Map
		End Get
	End Property

	Public ReadOnly Property Diffuse2Map As TextureUnit
		Get
			Return _Diffuse2Map
		End Get
	End Property

	Public ReadOnly Property SpecularMap As TextureUnit
		Get
			Return _SpecularMap
		End Get
	End Property

	Public ReadOnly Property NormalMap As TextureUnit
		Get
			Return _NormalMap
		End Get
	End Property

	Public ReadOnly Property EnvironmentMap As TextureUnit
		Get
			Return _EnvironmentMap
		End Get
	End Property
End Class
