// Stand-in for the maker's shared library of the game's mods: the keybind hub's open state.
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
