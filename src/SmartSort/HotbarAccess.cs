/*
 * The game's hotbar as the features need it: the inventory cells behind it, the cells shown on
 * the HUD, and the active slot.
 */
namespace SmartSort
{
    internal static class HotbarAccess
    {
        public static InventoryCell[] Cells(Hotbar hotbar)
        {
            return hotbar.cells;
        }

        public static InventoryCell[] HudCells(Hotbar hotbar)
        {
            return hotbar.hudCells;
        }

        public static int GetActive(Hotbar hotbar)
        {
            return hotbar.currentActive;
        }

        /// <summary>Selects the slot as the number keys do.</summary>
        public static void SetActive(Hotbar hotbar, int slot)
        {
            hotbar.currentActive = slot;
            hotbar.UpdateHotbar();
        }
    }
}
