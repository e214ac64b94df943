/*
 * Fills the itembar in the order of the configured slot categories. For each category that is not
 * None, it picks the strongest matching item not yet chosen, searching the itembar and backpack
 * cells together. It then swaps those items into the itembar cells, starting from the first. A
 * category with no match is skipped, so later picks move up and the list compacts. Cells exchange
 * item references only, and the UI and hotbar are refreshed once if anything moved.
 */
using System;
using System.Collections.Generic;
using UnityEngine;

namespace SmartSort
{
    /// <summary>
    /// Reorders itembar items to match your priority config by swapping items between cells.
    /// Picks from both the itembar (hotkeys) and backpack grids.
    /// </summary>
    internal static class InventorySorter
    {
        /// <summary>
        /// Reentry guard: while this is true, Sort returns at once. It is cleared in the finally
        /// block, so an early return or an exception never leaves sorting locked.
        /// </summary>
        private static bool _isSorting;

        public static void Sort()
        {
            if (_isSorting) return;

            InventoryUI ui = InventoryUI.Instance;
            if (ui == null || ui.cells == null || ui.cells.Count == 0) return;
            _isSorting = true;
            try
            {
                List<InventoryCell> hotbar = GetHotbarCells(ui);
                if (hotbar.Count == 0) return;

                List<InventoryCell> backpack = GetBackpackCells(ui);
                List<InventoryCell> allCells = new List<InventoryCell>(hotbar.Count + backpack.Count);
                allCells.AddRange(hotbar);
                allCells.AddRange(backpack);

                List<InventoryItem> orderedItems = new List<InventoryItem>();
                HashSet<InventoryItem> pickedItems = new HashSet<InventoryItem>();

                // SlotPriorities is walked in index order, so Slot1 decides the first itembar
                // cell. pickedItems stops one item from filling two slots: two Sword entries take
                // the best sword and the second-best sword.
                foreach (var entry in Plugin.SlotPriorities)
                {
                    // Stops once every itembar cell has a target, so any further priorities are
                    // ignored.
                    if (orderedItems.Count >= hotbar.Count) break;

                    HotbarSlotCategory category = entry.Value;
                    if (category == HotbarSlotCategory.None) continue;

                    InventoryItem best = FindBestItemForCategory(allCells, category, pickedItems);
                    if (best != null)
                    {
                        orderedItems.Add(best);
                        pickedItems.Add(best);
                    }
                }

                bool changed = false;
                // Item i goes to hotbar cell i. Example: priorities Sword, Bow, Pickaxe with no
                // bow owned give [sword, pickaxe], so the pickaxe lands in the second cell. Cells
                // past orderedItems.Count keep whatever they hold, including items displaced by
                // earlier swaps.
                for (int i = 0; i < orderedItems.Count; i++)
                {
                    InventoryCell cell = hotbar[i];
                    InventoryItem desired = orderedItems[i];
                    if (ReferenceEquals(cell.currentItem, desired)) continue;

                    // The search runs after the earlier swaps, so it finds where the item is now.
                    // Earlier itembar cells already hold other picked items, so the source is
                    // never one of them.
                    InventoryCell source = FindCellContaining(allCells, desired);
                    if (source == null) continue;

                    // Swapping instead of moving keeps every item in some cell: the displaced item
                    // takes the source cell, which may be in the backpack.
                    InventoryItem previous = cell.currentItem;
                    cell.currentItem = desired;
                    source.currentItem = previous;
                    changed = true;
                }

                if (changed)
                {
                    ui.UpdateAllCells();
                    if (Hotbar.Instance != null)
                        Hotbar.Instance.UpdateHotbar();
                }
            }
            finally
            {
                _isSorting = false;
            }
        }

        /// <summary>Cells that belong to the itembar (hotkeys).</summary>
        internal static List<InventoryCell> GetHotbarCells(InventoryUI ui)
        {
            return GetCellsUnder(ui, ui.hotkeysTransform);
        }

        /// <summary>Cells that belong to the main backpack grid.</summary>
        internal static List<InventoryCell> GetBackpackCells(InventoryUI ui)
        {
            return GetCellsUnder(ui, ui.inventoryParent);
        }

        /// <summary>
        /// Returns every cell anywhere below parent, inactive ones included, in hierarchy order. It
        /// keeps only cells that are also in ui.cells, each at most once. A null parent or cell
        /// list gives an empty list, which makes Sort return early for the itembar.
        /// </summary>
        private static List<InventoryCell> GetCellsUnder(InventoryUI ui, Transform parent)
        {
            List<InventoryCell> result = new List<InventoryCell>();
            if (ui == null || parent == null || ui.cells == null) return result;

            HashSet<InventoryCell> all = new HashSet<InventoryCell>(ui.cells);
            HashSet<InventoryCell> seen = new HashSet<InventoryCell>();
            InventoryCell[] found = parent.GetComponentsInChildren<InventoryCell>(true);
            for (int i = 0; i < found.Length; i++)
            {
                InventoryCell cell = found[i];
                if (cell == null || !all.Contains(cell) || !seen.Add(cell)) continue;
                result.Add(cell);
            }

            return result;
        }

        private static InventoryCell FindCellContaining(List<InventoryCell> cells, InventoryItem target)
        {
            for (int i = 0; i < cells.Count; i++)
            {
                if (ReferenceEquals(cells[i].currentItem, target))
                    return cells[i];
            }
            return null;
        }

        /// <summary>
        /// Linear scan that keeps whichever item sorts first. Empty stacks, excluded items and
        /// items of other types are skipped, and null is returned when nothing qualifies.
        /// </summary>
        private static InventoryItem FindBestItemForCategory(
            List<InventoryCell> cells,
            HotbarSlotCategory category,
            HashSet<InventoryItem> excluded)
        {
            InventoryItem best = null;
            for (int i = 0; i < cells.Count; i++)
            {
                InventoryItem item = cells[i].currentItem;
                if (item == null || item.amount <= 0 || excluded.Contains(item)) continue;
                if (!MatchesCategory(item, category)) continue;

                if (best == null || CompareWithinCategory(item, best, category) < 0)
                    best = item;
            }
            return best;
        }

        private static bool MatchesCategory(InventoryItem item, HotbarSlotCategory category)
        {
            // Food also matches any item tagged Food, whatever its type. None and other values
            // match nothing.
            return category switch
            {
                HotbarSlotCategory.Sword => item.type == InventoryItem.ItemType.Sword,
                HotbarSlotCategory.Bow => item.type == InventoryItem.ItemType.Bow,
                HotbarSlotCategory.Pickaxe => item.type == InventoryItem.ItemType.Pickaxe,
                HotbarSlotCategory.Axe => item.type == InventoryItem.ItemType.Axe,
                HotbarSlotCategory.Food => item.type == InventoryItem.ItemType.Food || item.tag == InventoryItem.ItemTag.Food,
                HotbarSlotCategory.Shield => item.type == InventoryItem.ItemType.Shield,
                HotbarSlotCategory.Shovel => item.type == InventoryItem.ItemType.Shovel,
                _ => false,
            };
        }

        /// <summary>Negative means <paramref name="a"/> sorts before <paramref name="b"/> (higher priority).</summary>
        private static int CompareWithinCategory(InventoryItem a, InventoryItem b, HotbarSlotCategory category)
        {
            int cmp;

            // The category stat is compared first, with higher winning, because b.CompareTo(a)
            // reverses the order. Example: attackDamage a=12 and b=8 gives 8.CompareTo(12) = -1,
            // so a sorts first. Ties, and categories without a stat, fall through to tier, rarity
            // and amount (each higher first), then to name, ascending and ignoring case.
            switch (category)
            {
                case HotbarSlotCategory.Sword:
                case HotbarSlotCategory.Bow:
                    cmp = b.attackDamage.CompareTo(a.attackDamage);
                    if (cmp != 0) return cmp;
                    break;

                case HotbarSlotCategory.Pickaxe:
                case HotbarSlotCategory.Axe:
                case HotbarSlotCategory.Shovel:
                    cmp = b.resourceDamage.CompareTo(a.resourceDamage);
                    if (cmp != 0) return cmp;
                    break;

                case HotbarSlotCategory.Food:
                    // Food uses the shared food ordering and re-reads the custom order from config
                    // on every comparison.
                    cmp = Plugin.CompareFoodWithRanks(a, b, Plugin.ParseFoodPriorityMap());
                    if (cmp != 0) return cmp;
                    break;

                case HotbarSlotCategory.Shield:
                    cmp = b.armor.CompareTo(a.armor);
                    if (cmp != 0) return cmp;
                    break;
            }

            cmp = b.tier.CompareTo(a.tier);
            if (cmp != 0) return cmp;
            cmp = b.rarity.CompareTo(a.rarity);
            if (cmp != 0) return cmp;
            cmp = b.amount.CompareTo(a.amount);
            if (cmp != 0) return cmp;
            return string.Compare(a.name, b.name, StringComparison.OrdinalIgnoreCase);
        }
    }
}
