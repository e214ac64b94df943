// Stand-in for the maker's shared library of the game's mods: the keybind hub's open state, shared
// colours and textures.
namespace MuckModsShared
{
    public static class KeybindHub
    {
        public static bool IsOpen { get; set; }

        /// <summary>True only when the hub was open, which it then closes.</summary>
        public static bool TryConsumeEscape()
        {
            if (!IsOpen) return false;
            IsOpen = false;
            return true;
        }
    }
}

namespace MuckModsShared
{
    /// <summary>Shared colours and plain one-colour textures.</summary>
    public static class Ob
    {
        private static readonly System.Collections.Generic.Dictionary<UnityEngine.Color, UnityEngine.Texture2D> Solids = new System.Collections.Generic.Dictionary<UnityEngine.Color, UnityEngine.Texture2D>();

        public static UnityEngine.Color Gold => new UnityEngine.Color(0.91f, 0.7f, 0.29f, 1f);

        /// <summary>A 1x1 texture of the colour, made once per colour.</summary>
        public static UnityEngine.Texture2D Solid(UnityEngine.Color color)
        {
            if (!Solids.TryGetValue(color, out var texture) || texture == null)
            {
                texture = new UnityEngine.Texture2D(1, 1, UnityEngine.TextureFormat.RGBA32, false) { name = "solid" };
                texture.SetPixel(0, 0, color);
                texture.Apply();
                Solids[color] = texture;
            }
            return texture;
        }
    }
}
