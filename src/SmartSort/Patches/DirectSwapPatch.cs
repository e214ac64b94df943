/*
 * Lets a held storage item be dropped or clicked onto another storage cell to place, merge or swap
 * it when the DirectSwapOnClick option is on. Postfixes on pointer enter and exit, PickupItem and
 * PlaceItem track the hovered cell and the cell and item last picked up. OnUpdate acts when the
 * left button is released over another storage cell, and the OnPointerDown prefix acts when
 * pressing on an occupied one. Both require the source cell to still be empty and the held object
 * to be the one picked from it.
 */
using System;
using System.Reflection;
using HarmonyLib;
using UnityEngine;
using UnityEngine.EventSystems;

namespace SmartSort.Patches
{
    [HarmonyPatch]
    static class DirectSwapPatch
    {
        /// <summary>
        /// Reflection handles for the cell's ready flag, the UI's cursor-icon refresh and the
        /// cell's compatibility check. Both MethodInfo fields may be null, and each use copes with
        /// that.
        /// </summary>
        private static readonly AccessTools.FieldRef<InventoryCell, bool> ReadyRef =
            AccessTools.FieldRefAccess<InventoryCell, bool>("ready");

        private static readonly MethodInfo UpdateMouseSpriteMethod =
            AccessTools.Method(typeof(InventoryUI), "UpdateMouseSprite");

        private static readonly MethodInfo IsCompatibleMethod =
            AccessTools.Method(typeof(InventoryCell), "IsItemCompatibleWithCell", new[] { typeof(InventoryItem) });

        /// <summary>
        /// Shared state read by OnUpdate and both prefixes. The two pick-up fields are always set
        /// or cleared together.
        /// </summary>
        private static InventoryCell _lastSourceCell;
        private static InventoryItem _lastPickedItem;
        private static InventoryCell _hoveredCell;
        [HarmonyPatch(typeof(InventoryCell), "OnPointerEnter")]
        [HarmonyPostfix]
        static void OnPointerEnterPostfix(InventoryCell __instance)
        {
            if (__instance != null)
                _hoveredCell = __instance;
        }
        [HarmonyPatch(typeof(InventoryCell), "OnPointerExit")]
        [HarmonyPostfix]
        static void OnPointerExitPostfix(InventoryCell __instance)
        {
            // Clears only when leaving the recorded cell, so a late exit from the previous cell
            // cannot drop the new hover.
            if (ReferenceEquals(_hoveredCell, __instance))
                _hoveredCell = null;
        }

        [HarmonyPatch(typeof(InventoryCell), "PickupItem")]
        [HarmonyPostfix]
        static void PickupItemPostfix(InventoryCell __instance, InventoryItem __result)
        {
            // Records the pick-up only when a storage cell was emptied into the cursor. A partial
            // pick-up or another cell type clears the record, so swaps never refill a source that
            // still holds something.
            if (__instance != null && __instance.cellType == InventoryCell.CellType.Storage &&
                __instance.currentItem == null && __result != null)
            {
                _lastSourceCell = __instance;
                _lastPickedItem = __result;
                return;
            }

            _lastSourceCell = null;
            _lastPickedItem = null;
        }

        [HarmonyPatch(typeof(InventoryUI), "PlaceItem")]
        [HarmonyPostfix]
        static void PlaceItemPostfix(InventoryUI __instance)
        {
            // Once the mouse is empty the pick-up no longer applies. If something is still held,
            // the record is kept for a later release.
            if (__instance == null || __instance.currentMouseItem == null)
            {
                _lastSourceCell = null;
                _lastPickedItem = null;
            }
        }
        internal static void OnUpdate()
        {
            if (Plugin.DirectSwapOnClick == null || !Plugin.DirectSwapOnClick.Value)
                return;

            if (!Input.GetMouseButtonUp(0))
                return;

            var ui = InventoryUI.Instance;
            if (ui == null || !ui.HoldingItem())
                return;

            if (_hoveredCell == null || !_hoveredCell.gameObject.activeInHierarchy)
                return;

            var targetCell = _hoveredCell;

            if (targetCell.cellType != InventoryCell.CellType.Storage)
                return;

            var held = ui.currentMouseItem;
            if (held == null || _lastSourceCell == null ||
                _lastSourceCell == targetCell ||
                _lastSourceCell.currentItem != null ||
                !ReferenceEquals(held, _lastPickedItem))
                return;

            var target = targetCell.currentItem;

            if (target == null)
            {
                if (!IsCellCompatible(targetCell, held))
                    return;

                targetCell.currentItem = held;
                ui.currentMouseItem = null;
                UpdateMouseSpriteMethod?.Invoke(ui, null);
                targetCell.UpdateCell();
                // Both cells are synced because either may be an armour slot; non-armour cells are
                // ignored.
                SyncArmorIfNeeded(ui.armorCells, targetCell);
                SyncArmorIfNeeded(ui.armorCells, _lastSourceCell);

                if (Hotbar.Instance != null)
                    Hotbar.Instance.UpdateHotbar();

                _lastSourceCell = null;
                _lastPickedItem = null;
                return;
            }

            // Merges into a matching stack, as the game does; a full one takes nothing and is never
            // swapped. Example: a target of 7 with max 10 and 5 held gives move 3, leaving 10 and 2
            // still held with the record kept. Holding 2 instead empties the cursor and destroys
            // the held object.
            if (held.Compare(target) && held.stackable)
            {
                int move = Math.Min(target.max - target.amount, held.amount);
                target.amount += move;
                held.amount -= move;

                if (held.amount <= 0)
                {
                    UnityEngine.Object.Destroy(held);
                    ui.currentMouseItem = null;
                    _lastSourceCell = null;
                    _lastPickedItem = null;
                }

                UpdateMouseSpriteMethod?.Invoke(ui, null);
                targetCell.UpdateCell();
                if (Hotbar.Instance != null)
                    Hotbar.Instance.UpdateHotbar();
                return;
            }

            // Anything else is a swap, which does nothing if either item does not fit the other
            // cell.
            TryPerformSwap(targetCell, ui, held, target);
        }

        [HarmonyPatch(typeof(InventoryCell), "OnPointerDown")]
        [HarmonyPrefix]
        static bool OnPointerDownPrefix(InventoryCell __instance, PointerEventData eventData)
        {
            if (Plugin.DirectSwapOnClick == null || !Plugin.DirectSwapOnClick.Value)
                return true;

            if (__instance == null || !ReadyRef(__instance))
                return true;

            if (__instance.cellType != InventoryCell.CellType.Storage)
                return true;

            if (eventData == null || eventData.button != PointerEventData.InputButton.Left)
                return true;

            if (Input.GetKey(KeyCode.LeftShift) || Input.GetKey(KeyCode.RightShift))
                return true;

            InventoryUI ui = InventoryUI.Instance;
            if (ui == null || !ui.HoldingItem())
                return true;

            InventoryItem held = ui.currentMouseItem;
            InventoryItem target = __instance.currentItem;
            if (held == null || target == null)
                return true;

            if (_lastSourceCell == null ||
                _lastSourceCell == __instance ||
                _lastSourceCell.currentItem != null ||
                !ReferenceEquals(held, _lastPickedItem))
                return true;

            // Matching stackable items are left for the original handler to merge.
            if (held.Compare(target) && held.stackable)
                return true;

            if (!TryPerformSwap(__instance, ui, held, target))
                return true;

            // Clears the ready flag, schedules GetReady after two frame durations and skips the
            // original handler. Until GetReady runs, both OnPointerDown prefixes pass clicks
            // through.
            ReadyRef(__instance) = false;
            __instance.Invoke("GetReady", Time.deltaTime * 2f);
            return false;
        }

        private static bool TryPerformSwap(InventoryCell targetCell, InventoryUI ui, InventoryItem held, InventoryItem target)
        {
            // The held item must fit the target cell, and the displaced item must fit the source
            // cell it moves into.
            if (!IsCellCompatible(targetCell, held) ||
                !IsCellCompatible(_lastSourceCell, target))
                return false;

            targetCell.currentItem = held;
            _lastSourceCell.currentItem = target;
            ui.currentMouseItem = null;
            UpdateMouseSpriteMethod?.Invoke(ui, null);
            targetCell.UpdateCell();
            _lastSourceCell.UpdateCell();
            SyncArmorIfNeeded(ui.armorCells, targetCell);
            SyncArmorIfNeeded(ui.armorCells, _lastSourceCell);

            if (Hotbar.Instance != null)
                Hotbar.Instance.UpdateHotbar();

            _lastSourceCell = null;
            _lastPickedItem = null;
            return true;
        }

        private static bool IsCellCompatible(InventoryCell cell, InventoryItem item)
        {
            // Prefers the game's check. Otherwise a cell with no tags accepts anything, and a
            // tagged cell needs the item's tag.
            if (IsCompatibleMethod != null)
                return (bool)IsCompatibleMethod.Invoke(cell, new object[] { item });

            if (cell.tags == null || cell.tags.Length == 0)
                return true;

            for (int i = 0; i < cell.tags.Length; i++)
                if (cell.tags[i] == item.tag)
                    return true;

            return false;
        }

        private static void SyncArmorIfNeeded(InventoryCell[] armorCells, InventoryCell cell)
        {
            if (armorCells == null || cell == null)
                return;

            for (int i = 0; i < armorCells.Length; i++)
            {
                if (ReferenceEquals(armorCells[i], cell))
                {
                    // The sibling index serves as the armour slot index, and -1 marks an emptied
                    // slot.
                    int itemId = cell.currentItem != null ? cell.currentItem.id : -1;
                    PlayerStatus.Instance?.UpdateArmor(cell.transform.GetSiblingIndex(), itemId);
                    UiSfx.Instance?.PlayArmor();
                    return;
                }
            }
        }
    }
}
