' Declares the state of a material type that inherits BaseMaterial and works with XNA graphics: a
' Shared byte array, one Effect object, many EffectParameter handles for lighting, texture slots
' and transform matrices, and public value sources for colors and specular power. The class is
' declared Partial, and no methods appear here.
Imports Core
Imports Microsoft.Xna.Framework.Graphics

Partial Public Class StandardMaterial
    Inherits BaseMaterial
    'Shared Properties and Methods'
    Shared effectCode As Byte()
    ''' <summary>
    ''' Lighting and surface-term handles; the short names _k_a, _k_d, _k_s and _n are kept as they
    ''' stand.
    ''' </summary>
    Private _g_LightDir As EffectParameter
    Private _g_LightPos As EffectParameter
    Private _g_LightCol As EffectParameter
    Private _k_a As EffectParameter
    Private _k_d As EffectParameter
    Private _k_s As EffectParameter
    Private _n As EffectParameter
    Private _g_AlphaVertex As EffectParameter
    Private _g_AddVertexColor As EffectParameter
    Private _g_UseParallax As EffectParameter
    Private _g_BumpScale As EffectParameter
    Private _g_ParallaxScale As EffectParameter
    Private _g_ParallaxBias As EffectParameter
    ''' <summary>
    ''' Texture slots come as pairs, one Enable handle beside one texture handle, running from
    ''' ambient occlusion to reflection.
    ''' </summary>
    Private _g_AmbientOccEnable As EffectParameter
    Private _g_AmbientOccTexture As EffectParameter
    Private _g_TopDiffuseEnable As EffectParameter
    Private _g_TopTexture As EffectParameter
    Private _g_BottomDiffuseEnable As EffectParameter
    Private _g_BottomTexture As EffectParameter
    Private _g_SpecularEnable As EffectParameter
    Private _g_SpecularTexture As EffectParameter
    Private _g_NormalEnable As EffectParameter
    Private _g_NormalTexture As EffectParameter
    Private _g_ReflectionEnable As EffectParameter
    Private _g_ReflectionTexture As EffectParameter
    Private _g_ReflectAmount As EffectParameter

    ''' <summary>
    ''' Matrix handles are kept as separate fields, including both single and combined matrices.
    ''' </summary>
    Private _World As EffectParameter
    Private _WorldI As EffectParameter
    Private _View As EffectParameter
    Private _ViewI As EffectParameter
    Private _Projection As EffectParameter
    Private _WorldViewProj As EffectParameter
    Private _WorldView As EffectParameter

    ''' <summary>
    ''' Top diffuse, bottom diffuse, specular, ambient and normal each get one index handle and one
    ''' transform handle; _blending has no pair.
    ''' </summary>
    Private _topDiffuseIndex As EffectParameter
    Private _bottomDiffuseIndex As EffectParameter
    Private _specularIndex As EffectParameter
    Private _ambientIndex As EffectParameter
    Private _normalIndex As EffectParameter
    Private _blending As EffectParameter
    Private _topDiffuseTransform As EffectParameter
    Private _bottomDiffuseTransform As EffectParameter
    Private _specularTransform As EffectParameter
    Private _ambientTransform As EffectParameter
    Private _normalTransform As EffectParameter

    ''' <summary>
    ''' Unlike the Shared effectCode, this Effect is held per instance.
    ''' </summary>
    Private effet As Effect

    'Public fields / properties
    Public SpecularPowerSource As IValueSource(Of Integer)
    ''' <summary>
    ''' These sources are typed as interfaces, so any IValueSource implementation can supply the
    ''' colors, and SpecularPowerSource supplies an Integer.
    ''' </summary>
    Public DiffuseColorSource As IValueSource(Of Color)
    Public AmnbientColorSource As IValueSource(Of Color)
    Public SpecularColorSource As IValueSource(Of Color)


    'Private fields
    Private _topTexture As String

End Class
