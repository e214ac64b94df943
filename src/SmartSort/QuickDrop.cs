/*
 * On the drop key, drops the item selected in the itembar: one unit, or the whole stack while
 * either Ctrl key is held. It acts only while chat, the inventory and the settings window are all
 * closed, and only if the item is found in an itembar cell. That cell's count is lowered, the cell
 * is cleared at zero, and then the cell and the hotbar are refreshed.
 */
using UnityEngine;

namespace SmartSort
{
    /// <summary>
    /// Drops the held itembar item to the ground while the inventory is closed.
    /// </summary>
    internal static class QuickDrop
    {
        public static void OnUpdate()
        {
            if (Plugin.DropKey == null || !Input.GetKeyDown(Plugin.DropKey.Value))
                return;

            if (ChatBox.Instance != null && ChatBox.Instance.typing)
                return;

            InventoryUI ui = InventoryUI.Instance;
            if (ui == null || Hotbar.Instance == null || SettingsMenu.IsOpen)
                return;

            // An active backDrop counts as the inventory being open, so the key does nothing then.
            if (ui.backDrop != null && ui.backDrop.activeInHierarchy)
                return;

            InventoryItem item = Hotbar.Instance.currentItem;
            if (item == null || item.amount <= 0)
                return;

            InventoryCell holdingCell = null;
            foreach (InventoryCell cell in InventorySorter.GetHotbarCells(ui))
            {
                if (ReferenceEquals(cell.currentItem, item))
                {
                    holdingCell = cell;
                    break;
                }
            }

            if (holdingCell == null)
                return;

            // With Ctrl, amount equals the whole stack, so the cell empties; without it, a stack
            // of 3 becomes 2.
            int amount = Input.GetKey(KeyCode.LeftControl) || Input.GetKey(KeyCode.RightControl)
                ? item.amount
                : 1;

            ClientSend.DropItem(item.id, amount);
            // The local count is lowered right after the drop request goes out through ClientSend.
            item.amount -= amount;
            if (item.amount <= 0)
                holdingCell.currentItem = null;

            holdingCell.UpdateCell();
            Hotbar.Instance.UpdateHotbar();
        }
    }
}
