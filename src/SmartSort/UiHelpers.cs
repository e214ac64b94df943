/*
 * Small questions about the game's UI that several features ask: is chat being typed in, is the
 * inventory open, where is a cell on screen; and the one refresh of every cell and the hotbar.
 */
using UnityEngine;

namespace SmartSort
{
    internal static class UiHelpers
    {
        public static bool Typing()
        {
            return ChatBox.Instance != null && ChatBox.Instance.typing;
        }

        /// <summary>True while the inventory's backdrop is shown.</summary>
        public static bool InventoryOpen()
        {
            return InventoryUI.Instance != null && InventoryUI.Instance.backDrop != null
                && InventoryUI.Instance.backDrop.activeInHierarchy;
        }

        public static void RefreshInventory()
        {
            if (InventoryUI.Instance != null)
                InventoryUI.Instance.UpdateAllCells();
            if (Hotbar.Instance != null)
                Hotbar.Instance.UpdateHotbar();
        }

        /// <summary>
        /// The cell's rect in GUI coordinates (origin top-left), from its RectTransform's world
        /// corners on the overlay canvas (origin bottom-left). False for a hidden cell.
        /// </summary>
        public static bool TryGetScreenRect(InventoryCell cell, out Rect rect)
        {
            rect = default;
            if (cell == null || !cell.gameObject.activeInHierarchy || !(cell.transform is RectTransform rt))
                return false;
            Vector3[] corners = new Vector3[4];
            rt.GetWorldCorners(corners);
            rect = new Rect(corners[0].x, Screen.height - corners[1].y, corners[2].x - corners[0].x, corners[1].y - corners[0].y);
            return true;
        }
    }
}
