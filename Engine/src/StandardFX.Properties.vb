' Wraps a shader effect in typed properties so callers can set material colours, lighting flags,
' texture maps and blending without touching raw effect parameters. The main constructor looks up
' every named parameter once and keeps each handle in a field. Each property then reads or writes
' through its handle. Each texture setter also updates a matching enable flag, so the flag always
' reflects whether a map is bound. Parameters that share an EffectPool are shared with every other
' effect built on that same pool.
Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Graphics

Partial Public Class StandardFX
    Inherits Effect

    ''' <summary>
    ''' Builds the effect from effectCode with no compiler options. Passing a pool lets matching
    ''' shared parameters, such as the view and projection matrices, be set once for all effects in
    ''' that pool.
    ''' </summary>
    Public Sub New(ByVal graphicsDevice As GraphicsDevice, ByVal effectPool As EffectPool)
        MyBase.New(graphicsDevice, effectCode, CompilerOptions.None, effectPool)

        ' Caching the handles here means later property calls skip a name lookup on every frame.
        ' Each string must match a parameter name declared in the effect source.
        _ParamID = Parameters("ParamID")
        _Script = Parameters("Script")
        _g_LightDir = Parameters("g_LightDir")
        _g_LightPos = Parameters("g_LightPos")
        _g_LightCol = Parameters("g_LightCol")
        _k_a = Parameters("k_a")
        _k_d = Parameters("k_d")
        _k_s = Parameters("k_s")
        _n = Parameters("n")
        _g_AlphaVertex = Parameters("g_AlphaVertex")
        _g_AddVertexColor = Parameters("g_AddVertexColor")
        _g_UseParallax = Parameters("g_UseParallax")
        _g_BumpScale = Parameters("g_BumpScale")
        _g_ParallaxScale = Parameters("g_ParallaxScale")
        _g_ParallaxBias = Parameters("g_ParallaxBias")
        _g_AmbientOccEnable = Parameters("g_AmbientOccEnable")
        _g_AmbientOccTexture = Parameters("g_AmbientOccTexture")
        _g_TopDiffuseEnable = Parameters("g_TopDiffuseEnable")
        _g_TopTexture = Parameters("g_TopTexture")
        _g_BottomDiffuseEnable = Parameters("g_BottomDiffuseEnable")
        _g_BottomTexture = Parameters("g_BottomTexture")
        _g_SpecularEnable = Parameters("g_SpecularEnable")
        _g_SpecularTexture = Parameters("g_SpecularTexture")
        _g_NormalEnable = Parameters("g_NormalEnable")
        _g_NormalTexture = Parameters("g_NormalTexture")
        _g_ReflectionEnable = Parameters("g_ReflectionEnable")
        _g_ReflectionTexture = Parameters("g_ReflectionTexture")
        _g_ReflectAmount = Parameters("g_ReflectAmount")
        _World = Parameters("World")
        _WorldI = Parameters("WorldI")
        _View = Parameters("View")
        _ViewI = Parameters("ViewI")
        _Projection = Parameters("Projection")
        _WorldViewProj = Parameters("WorldViewProj")
        _WorldView = Parameters("WorldView")
        _topDiffuseIndex = Parameters("topDiffuseIndex")
        _bottomDiffuseIndex = Parameters("bottomDiffuseIndex")
        _specularIndex = Parameters("specularIndex")
        _ambientIndex = Parameters("ambientIndex")
        _normalIndex = Parameters("normalIndex")
        _blending = Parameters("blending")
        _topDiffuseTransform = Parameters("topDiffuseTransform")
        _bottomDiffuseTransform = Parameters("bottomDiffuseTransform")
        _specularTransform = Parameters("specularTransform")
        _ambientTransform = Parameters("ambientTransform")
        _normalTransform = Parameters("normalTransform")
    End Sub

    ''' <summary>
    ''' Passing Nothing as the pool gives this effect its own parameters, so values set here are not
    ''' shared with any other effect.
    ''' </summary>
    Public Sub New(ByVal graphicsDevice As GraphicsDevice)
        Me.New(graphicsDevice, Nothing)
    End Sub

    ''' <summary>
    ''' Maps to k_a. Color stores 8-bit channels, so a stored Vector4(1, 0.5, 0, 1) reads back as
    ''' about (255, 128, 0, 255), and any channel outside 0 to 1 is clamped when read.
    ''' </summary>
    Public Property AmnbientColor() As Color
        Get
            Return New Color(_k_a.GetValueVector4())
        End Get
        Set(ByVal value As Color)
            _k_a.SetValue(value.ToVector4())
        End Set
    End Property

    ''' <summary>
    ''' Backed by k_d, with the same 8-bit rounding and clamping on read as the ambient colour.
    ''' </summary>
    Public Property DiffuseColor() As Color
        Get
            Return New Color(_k_d.GetValueVector4())
        End Get
        Set(ByVal value As Color)
            _k_d.SetValue(value.ToVector4())
        End Set
    End Property

    ''' <summary>
    ''' Backed by k_s. Reading back rounds each channel to 8 bits, as with the other colours.
    ''' </summary>
    Public Property SpecularColor() As Color
        Get
            Return New Color(_k_s.GetValueVector4())
        End Get
        Set(ByVal value As Color)
            _k_s.SetValue(value.ToVector4())
        End Set
    End Property

    ''' <summary>
    ''' Stored as an integer parameter, so it only holds whole exponents. A value such as 16 can be
    ''' set, but 16.5 cannot.
    ''' </summary>
    Public Property SpecularPower() As Int32
        Get
            Return _n.GetValueInt32
        End Get
        Set(ByVal value As Int32)
            _n.SetValue(value)
        End Set
    End Property

    ''' <summary>
    ''' These boolean properties simply mirror flags in the effect. Nothing here checks that the
    ''' mesh actually has vertex alpha or vertex colours.
    ''' </summary>
    Public Property UseAlphaVertex() As Boolean
        Get
            Return _g_AlphaVertex.GetValueBoolean
        End Get
        Set(ByVal value As Boolean)
            _g_AlphaVertex.SetValue(value)
        End Set
    End Property

    Public Property AddVertexColor() As Boolean
        Get
            Return _g_AddVertexColor.GetValueBoolean
        End Get
        Set(ByVal value As Boolean)
            _g_AddVertexColor.SetValue(value)
        End Set
    End Property

    Public Property UseParallax() As Boolean
        Get
            Return _g_UseParallax.GetValueBoolean
        End Get
        Set(ByVal value As Boolean)
            _g_UseParallax.SetValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw floats are passed straight through, with no range checks on the scale or bias.
    ''' </summary>
    Public Property BumpScale() As Single
        Get
            Return _g_BumpScale.GetValueSingle
        End Get
        Set(ByVal value As Single)
            _g_BumpScale.SetValue(value)
        End Set
    End Property

    Public Property ParallaxScale() As Single
        Get
            Return _g_ParallaxScale.GetValueSingle
        End Get
        Set(ByVal value As Single)
            _g_ParallaxScale.SetValue(value)
        End Set
    End Property

    Public Property ParallaxBias() As Single
        Get
            Return _g_ParallaxBias.GetValueSingle
        End Get
        Set(ByVal value As Single)
            _g_ParallaxBias.SetValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Binding a texture sets g_AmbientOccEnable to True, and assigning Nothing sets it to False.
    ''' The getter returns only the texture, not the flag.
    ''' </summary>
    Public Property AmbientTexture() As Texture2D
        Get
            Return _g_AmbientOccTexture.GetValueTexture2D
        End Get
        Set(ByVal value As Texture2D)
            _g_AmbientOccTexture.SetValue(value)
            If value Is Nothing Then
                _g_AmbientOccEnable.SetValue(False)
            Else
                _g_AmbientOccEnable.SetValue(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The top and bottom diffuse maps each have their own enable flag, so either one can be bound
    ''' without the other.
    ''' </summary>
    Public Property TopTexture() As Texture2D
        Get
            Return _g_TopTexture.GetValueTexture2D
        End Get
        Set(ByVal value As Texture2D)
            _g_TopTexture.SetValue(value)
            If value Is Nothing Then
                _g_TopDiffuseEnable.SetValue(False)
            Else
                _g_TopDiffuseEnable.SetValue(True)
            End If
        End Set
    End Property

    Public Property BottomTexture() As Texture2D
        Get
            Return _g_BottomTexture.GetValueTexture2D
        End Get
        Set(ByVal value As Texture2D)
            _g_BottomTexture.SetValue(value)
            If value Is Nothing Then
                _g_BottomDiffuseEnable.SetValue(False)
            Else
                _g_BottomDiffuseEnable.SetValue(True)
            End If
        End Set
    End Property

    Public Property SpecularTexture() As Texture2D
        Get
            Return _g_SpecularTexture.GetValueTexture2D
        End Get
        Set(ByVal value As Texture2D)
            _g_SpecularTexture.SetValue(value)
            If value Is Nothing Then
                _g_SpecularEnable.SetValue(False)
            Else
                _g_SpecularEnable.SetValue(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing unbinds the normal map and clears g_NormalEnable in the same call.
    ''' UseParallax and BumpScale are left as they were.
    ''' </summary>
    Public Property NormalTexture() As Texture2D
        Get
            Return _g_NormalTexture.GetValueTexture2D
        End Get
        Set(ByVal value As Texture2D)
            _g_NormalTexture.SetValue(value)
            If value Is Nothing Then
                _g_NormalEnable.SetValue(False)
            Else
                _g_NormalEnable.SetValue(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clearing the reflection map turns off g_ReflectionEnable. ReflectAmount keeps its last
    ''' value, so it takes effect again when a new map is bound.
    ''' </summary>
    Public Property ReflectionTexture() As Texture2D
        Get
            Return _g_ReflectionTexture.GetValueTexture2D
        End Get
        Set(ByVal value As Texture2D)
            _g_ReflectionTexture.SetValue(value)
            If value Is Nothing Then
                _g_ReflectionEnable.SetValue(False)
            Else
                _g_ReflectionEnable.SetValue(True)
            End If
        End Set
    End Property

    Public Property ReflectAmount() As Single
        Get
            Return _g_ReflectAmount.GetValueSingle
        End Get
        Set(ByVal value As Single)
            _g_ReflectAmount.SetValue(value)
        End Set
    End Property

    ''' <summary>
    ''' The enum is stored as its integer value. On read, CType turns any stored integer back into
    ''' DiffuseMapBlending without error, even one that matches no named member.
    ''' </summary>
    Public Property Blending() As DiffuseMapBlending
        Get
            Return CType(_blending.GetValueInt32, DiffuseMapBlending)
        End Get
        Set(ByVal value As DiffuseMapBlending)
            _blending.SetValue(CInt(value))
        End Set
    End Property

End Class    'StandardFX
