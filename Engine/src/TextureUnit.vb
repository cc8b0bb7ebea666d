Imports Microsoft.Xna.Framework.Graphics

''' <summary>
''' One texture slot of a material, holding the texture of that slot.
''' </summary>
Public Class TextureUnit
	Public Texture As Texture2D
End Class
