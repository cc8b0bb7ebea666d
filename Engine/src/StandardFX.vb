' Builds a custom XNA effect class from compiled effect code embedded in the containing assembly.
' A shared constructor loads that code into one byte array used by the whole type. The instance
' fields hold EffectParameter handles for lights, material terms, feature switches, texture slots
' with their index and transform values, a blending value, and the world, view and projection
' matrices. Public value-source fields supply the material colours and scalar amounts.
#Region " Imports "

Imports Microsoft.Xna.Framework.Graphics
Imports Core

#End Region

Partial Public Class StandardFX
    Inherits Effect

#Region " Private Members "

    'Compiled effect code read out of the containing assembly
    Private Shared effectCode As Byte()

    ''' <summary>
    ''' Runs once per application domain, before the type is first used, so every instance reads
    ''' from the same loaded array.
    ''' </summary>
    Shared Sub New()
        ' If no resource has this exact manifest name, the stream is Nothing, so CopyTo throws and
        ' the type fails to initialise. Copying into a MemoryStream means the stream length never
        ' has to be known up front.
        Using stream = GetType(StandardFX).Assembly.GetManifestResourceStream("Engine.StandardFX.fx"), code As New IO.MemoryStream
            stream.CopyTo(code)
            ' ToArray returns an array exactly as long as the bytes copied, not the buffer's spare
            ' capacity. Both streams are disposed when the Using block ends.
            effectCode = code.ToArray()
        End Using
    End Sub

#Region " Effect Parameters "

    ''' <summary>
    ''' One Dim declares two separate EffectParameter fields.
    ''' </summary>
    Dim _ParamID, _Script As EffectParameter


    'Inserted by pass compiler
    Dim _g_LightDir As EffectParameter
    Dim _g_LightPos As EffectParameter
    Dim _g_LightCol As EffectParameter

    'To Be Inserted by compiler
    Dim _k_a As EffectParameter
    Dim _k_d As EffectParameter
    Dim _k_s As EffectParameter
    Dim _n As EffectParameter

    Dim _g_AlphaVertex As EffectParameter
    Dim _g_AddVertexColor As EffectParameter
    Dim _g_UseParallax As EffectParameter
    Dim _g_BumpScale As EffectParameter
    Dim _g_ParallaxScale As EffectParameter
    Dim _g_ParallaxBias As EffectParameter
    Dim _g_AmbientOccEnable As EffectParameter
    Dim _g_AmbientOccTexture As EffectParameter

    Dim _g_TopDiffuseEnable As EffectParameter
    Dim _g_TopTexture As EffectParameter

    Dim _g_BottomDiffuseEnable As EffectParameter
    Dim _g_BottomTexture As EffectParameter

    Dim _g_SpecularEnable As EffectParameter
    Dim _g_SpecularTexture As EffectParameter

    Dim _g_NormalEnable As EffectParameter
    Dim _g_NormalTexture As EffectParameter

    Dim _g_ReflectionEnable As EffectParameter
    Dim _g_ReflectionTexture As EffectParameter
    Dim _g_ReflectAmount As EffectParameter

    '-----------------------------------------------------------------
    'World = object space to world space 
    Dim _World As EffectParameter

    'WorldI = world space to object space
    'Inserted by pass compiler
    Dim _WorldI As EffectParameter

    'View = world space to view space
    Dim _View As EffectParameter

    'ViewI = inverse of View
    'Inserted by pass compiler
    Dim _ViewI As EffectParameter

    'Projection = view space to clip space (HSL->HCL)
    Dim _Projection As EffectParameter
    '-----------------------------------------------------------------
    'Inserted by pass compiler
    Dim _WorldViewProj As EffectParameter
    Dim _WorldView As EffectParameter

    Dim _topDiffuseIndex As EffectParameter
    Dim _bottomDiffuseIndex As EffectParameter
    Dim _specularIndex As EffectParameter
    Dim _ambientIndex As EffectParameter
    Dim _normalIndex As EffectParameter

    Dim _blending As EffectParameter

    Dim _topDiffuseTransform As EffectParameter
    Dim _bottomDiffuseTransform As EffectParameter
    Dim _specularTransform As EffectParameter
    Dim _ambientTransform As EffectParameter
    Dim _normalTransform As EffectParameter
#End Region
#End Region
#Region " Public Properties "


    ''' <summary>
    ''' Despite the region name, these are public fields, not properties; each stays Nothing until a
    ''' caller assigns a source.
    ''' </summary>
    Public AmnbientColorSource As IValueSource(Of Color)
    Public DiffuseColorSource As IValueSource(Of Color)
    Public SpecularColorSource As IValueSource(Of Color)
    ''' <summary>
    ''' Unlike the Single sources below, this source yields an Integer.
    ''' </summary>
    Public SpecularPowerSource As IValueSource(Of Integer)

    Public BumpScaleSource As IValueSource(Of Single)

    Public ParallaxScaleSource As IValueSource(Of Single)

    Public ParallaxBiasSource As IValueSource(Of Single)

    Public ReflectionAmountSource As IValueSource(Of Single)
#End Region

End Class
