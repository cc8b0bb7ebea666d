/*
 * Lists resource kinds: Clr, four texture forms, sound effects, music and models.
 */
namespace Core
{
    public enum RessourceType
    {
        Clr,
        Texture2D,
        Texture3D,
        TextureCube,
        Texture1D,
        SoundEffect,
        Music,
        Model
    }
}
