/*
 * Quick-moves an occupied storage cell's item when it is clicked with right Shift, right-clicked
 * with an empty cursor while RightClickQuickMove is on, or passed to the game's ShiftClick.
 * TryQuickMove chooses the destination from where the item sits. An armour slot empties into the
 * backpack, then the hotbar. Armour items elsewhere swap into a fitting armour slot, and backpack
 * and hotbar items move to each other. MoveItemToCells does the transfer, topping up matching
 * stacks before using an empty cell.
 */
using System.Collections.Generic;
using HarmonyLib;
using UnityEngine;
using UnityEngine.EventSystems;

namespace SmartSort.Patches
{
    [HarmonyPatch]
    static class ShiftClickPatch
    {
        private static readonly AccessTools.FieldRef<InventoryCell, bool> ReadyRef =
            AccessTools.FieldRefAccess<InventoryCell, bool>("ready");
        [HarmonyPatch(typeof(InventoryCell), "OnPointerDown")]
        [HarmonyPrefix]
        static bool OnPointerDownPrefix(InventoryCell __instance, PointerEventData eventData)
        {
            if (__instance == null || !ReadyRef(__instance))
                return true;

            if (__instance.cellType != InventoryCell.CellType.Storage ||
                __instance.currentItem == null)
                return true;

            // Правый Shift или ПКМ (если RightClickQuickMove включён и мышь не занята).
            bool shift = Input.GetKey(KeyCode.RightShift);
            bool rmbQuick = Plugin.RightClickQuickMove != null && Plugin.RightClickQuickMove.Value &&
                            eventData != null && eventData.button == PointerEventData.InputButton.Right &&
                            InventoryUI.Instance != null && InventoryUI.Instance.currentMouseItem == null;

            if (!shift && !rmbQuick)
                return true;

            // Clears the ready flag and schedules GetReady after two frame durations, skipping the
            // original handler. Pointer-downs before then fall through to the original.
            ReadyRef(__instance) = false;
            __instance.Invoke("GetReady", Time.deltaTime * 2f);
            TryQuickMove(__instance);
            return false;
        }
        [HarmonyPatch(typeof(InventoryCell), "ShiftClick")]
        [HarmonyPrefix]
        static bool ShiftClickPrefix(InventoryCell __instance, ref bool __result)
        {
            if (__instance == null || __instance.cellType != InventoryCell.CellType.Storage ||
                __instance.currentItem == null)
                return true;

            if (InventoryUI.Instance == null)
                return true;

            // Takes over the game's shift-click for any occupied storage cell and reports it
            // handled even when nothing could move.
            TryQuickMove(__instance);
            __result = true;
            return false;
        }
        private static bool TryQuickMove(InventoryCell cell)
        {
            var ui = InventoryUI.Instance;
            if (ui == null || cell == null || cell.currentItem == null) return false;

            // Only membership and order of these lists are used here.
            var hotbar = InventorySorter.GetHotbarCells(ui);
            var backpack = InventorySorter.GetBackpackCells(ui);

            if (IsInArray(ui.armorCells, cell))
            {
                // Backpack cells come first, so unequipping prefers the backpack.
                var allFree = new List<InventoryCell>(backpack.Count + hotbar.Count);
                allFree.AddRange(backpack);
                allFree.AddRange(hotbar);
                if (MoveItemToCells(cell, allFree))
                {
                    PlayerStatus.Instance?.UpdateArmor(cell.transform.GetSiblingIndex(), -1);
                    UiSfx.Instance?.PlayArmor();
                    RefreshUi(ui);
                    return true;
                }

                return false;
            }

            // An armour item outside the armour slots goes to the first armour cell listing its
            // tag, swapping with whatever is there. If no such cell exists, it falls through to
            // the backpack and hotbar rules.
            if (IsArmorTag(cell.currentItem.tag))
            {
                InventoryCell armorTarget = FindMatchingArmorCell(ui.armorCells, cell.currentItem);
                if (armorTarget != null)
                {
                    var a = cell.currentItem;
                    var b = armorTarget.currentItem;
                    armorTarget.currentItem = a;
                    cell.currentItem = b;
                    armorTarget.UpdateCell();
                    cell.UpdateCell();

                    // Reports the newly equipped item's id for the slot at the cell's sibling
                    // index.
                    PlayerStatus.Instance?.UpdateArmor(armorTarget.transform.GetSiblingIndex(), a.id);
                    UiSfx.Instance?.PlayArmor();

                    RefreshUi(ui);
                    return true;
                }
            }

            if (backpack.Contains(cell))
            {
                if (MoveItemToCells(cell, hotbar))
                {
                    RefreshUi(ui);
                    return true;
                }
                return false;
            }

            if (hotbar.Contains(cell))
            {
                if (MoveItemToCells(cell, backpack))
                {
                    RefreshUi(ui);
                    return true;
                }
                return false;
            }

            return false;
        }

        private static bool MoveItemToCells(InventoryCell sourceCell, List<InventoryCell> targetCells)
        {
            var item = sourceCell.currentItem;
            if (item == null || targetCells == null || targetCells.Count == 0) return false;

            bool mergedSomething = false;

            // Merge pass in list order. Example: 12 of max 20, with targets holding 18 and 20 of
            // the same item, gives move 2 into the first and skips the full one. The remaining 10
            // are left to place.
            if (item.stackable && item.max > 1)
            {
                for (int i = 0; i < targetCells.Count && item.amount > 0; i++)
                {
                    var c = targetCells[i];
                    if (c == null || c.currentItem == null) continue;
                    if (!c.currentItem.Compare(item)) continue;
                    if (c.currentItem.amount >= c.currentItem.max) continue;

                    int move = Mathf.Min(c.currentItem.max - c.currentItem.amount, item.amount);
                    c.currentItem.amount += move;
                    item.amount -= move;
                    c.UpdateCell();
                    mergedSomething = true;
                }

                // A fully merged stack is destroyed and its source cell emptied.
                if (item.amount <= 0)
                {
                    Object.Destroy(item);
                    sourceCell.currentItem = null;
                    sourceCell.UpdateCell();
                    return true;
                }
            }

            // Whatever remains goes whole into the first empty target cell.
            for (int i = 0; i < targetCells.Count; i++)
            {
                var c = targetCells[i];
                if (c == null || c.currentItem != null) continue;
                c.currentItem = item;
                sourceCell.currentItem = null;
                c.UpdateCell();
                sourceCell.UpdateCell();
                return true;
            }

            // With no empty cell, a partial merge still counts as a move, and the source is
            // redrawn with its smaller amount.
            if (mergedSomething)
                sourceCell.UpdateCell();

            return mergedSomething;
        }

        private static bool IsInArray(InventoryCell[] cells, InventoryCell target)
        {
            if (cells == null || target == null) return false;
            for (int i = 0; i < cells.Length; i++)
                if (ReferenceEquals(cells[i], target)) return true;
            return false;
        }

        private static bool IsArmorTag(InventoryItem.ItemTag tag)
        {
            return tag == InventoryItem.ItemTag.Helmet ||
                   tag == InventoryItem.ItemTag.Chestplate ||
                   tag == InventoryItem.ItemTag.Pants ||
                   tag == InventoryItem.ItemTag.Boots;
        }

        /// <summary>
        /// Returns the first armour cell whose tags include the item's tag, occupied or not.
        /// </summary>
        private static InventoryCell FindMatchingArmorCell(InventoryCell[] armorCells, InventoryItem item)
        {
            if (armorCells == null || item == null) return null;
            for (int i = 0; i < armorCells.Length; i++)
            {
                var c = armorCells[i];
                if (c == null || c.tags == null) continue;
                for (int t = 0; t < c.tags.Length; t++)
                {
                    if (c.tags[t] == item.tag)
                        return c;
                }
            }

            return null;
        }

        private static void RefreshUi(InventoryUI ui)
        {
            ui.UpdateAllCells();
            if (Hotbar.Instance != null)
                Hotbar.Instance.UpdateHotbar();
        }
    }
}
