// Placeholder for the StandardFX shader: it declares each parameter that StandardFX looks up, with
// the type its property uses, and writes no shading.

string ParamID;
float Script;

float3 g_LightDir;
float3 g_LightPos;
float4 g_LightCol;

float4 k_a;
float4 k_d;
float4 k_s;
int n;

bool g_AlphaVertex;
bool g_AddVertexColor;
bool g_UseParallax;
float g_BumpScale;
float g_ParallaxScale;
float g_ParallaxBias;

bool g_AmbientOccEnable;
texture g_AmbientOccTexture;
bool g_TopDiffuseEnable;
texture g_TopTexture;
bool g_BottomDiffuseEnable;
texture g_BottomTexture;
bool g_SpecularEnable;
texture g_SpecularTexture;
bool g_NormalEnable;
texture g_NormalTexture;
bool g_ReflectionEnable;
texture g_ReflectionTexture;
float g_ReflectAmount;

float4x4 World;
float4x4 WorldI;
float4x4 View;
float4x4 ViewI;
float4x4 Projection;
float4x4 WorldViewProj;
float4x4 WorldView;

int topDiffuseIndex;
int bottomDiffuseIndex;
int specularIndex;
int ambientIndex;
int normalIndex;
int blending;

float4x4 topDiffuseTransform;
float4x4 bottomDiffuseTransform;
float4x4 specularTransform;
float4x4 ambientTransform;
float4x4 normalTransform;
