/*
 * Harmony prefixes that skip the game's pause, hotbar, use and build handling while the settings
 * menu or the shared keybind hub is open. Returning false skips the original method. For Pause,
 * the hub may consume Escape first; otherwise an open settings menu is closed instead of the game
 * pausing.
 */
using HarmonyLib;

namespace SmartSort
{
    /// <summary>
    /// Keeps game keys (Pause / Hotbar / Use / Build) from firing while the settings menu
    /// or the keybind hub owns the keyboard.
    /// </summary>
    [HarmonyPatch]
    internal static class SettingsMenuPatches
    {
        /// <summary>
        /// Priority.First puts this prefix ahead of other prefixes on the same method.
        /// </summary>
        [HarmonyPatch(typeof(OtherInput), "Pause")]
        [HarmonyPrefix]
        [HarmonyPriority(Priority.First)]
        private static bool PausePrefix()
        {
            if (MuckModsShared.KeybindHub.TryConsumeEscape())
            {
                return false;
            }
            // Escape then only closes the menu; the game's pause never runs.
            if (SettingsMenu.IsOpen)
            {
                SettingsMenu.Close();
                return false;
            }
            return true;
        }

        [HarmonyPatch(typeof(Hotbar), "Update")]
        [HarmonyPrefix]
        [HarmonyPriority(Priority.First)]
        private static bool HotbarUpdatePrefix()
        {
            return !SettingsMenu.IsOpen && !MuckModsShared.KeybindHub.IsOpen;
        }

        /// <summary>
        /// Blocks UpdateHotbar only when a menu or the hub is open and the scroll wheel moved more
        /// than 0.001 this frame. Without scrolling, or with neither open, the original runs.
        /// </summary>
        [HarmonyPatch(typeof(Hotbar), "UpdateHotbar")]
        [HarmonyPrefix]
        [HarmonyPriority(Priority.First)]
        private static bool HotbarUpdateHotbarPrefix()
        {
            // Scroll always belongs to our bars while the menu or hub is open.
            return !(SettingsMenu.IsOpen || MuckModsShared.KeybindHub.IsOpen) ||
                   !(UnityEngine.Mathf.Abs(UnityEngine.Input.mouseScrollDelta.y) > 0.001f);
        }

        /// <summary>
        /// Using the held item is blocked while either menu is open.
        /// </summary>
        [HarmonyPatch(typeof(UseInventory), "Use")]
        [HarmonyPrefix]
        private static bool UsePrefix()
        {
            return !SettingsMenu.IsOpen && !MuckModsShared.KeybindHub.IsOpen;
        }

        /// <summary>
        /// Build requests are blocked the same way.
        /// </summary>
        [HarmonyPatch(typeof(BuildManager), "RequestBuildItem")]
        [HarmonyPrefix]
        private static bool BuildPrefix()
        {
            return !SettingsMenu.IsOpen && !MuckModsShared.KeybindHub.IsOpen;
        }
    }
}
