/*
 * Lets crafting draw on closed, idle chests within the quick-stack radius when the player's own
 * Inventory cells don't hold enough materials. The craftable postfix can only change a false
 * result to true. The craft prefix takes over only when the player alone can't pay. Both get a
 * nearest-first chest list from the same search. Payment goes through each requirement, taking
 * from player cells first and then from chests in distance order, and sends an update for every
 * chest cell it touches. It then adds the result and refreshes the UI. The search reuses one
 * shared buffer, so a returned list is only valid until the next search.
 */
using System.Collections.Generic;
using HarmonyLib;
using UnityEngine;

namespace SmartSort
{
    /// <summary>
    /// CraftFromChests: any recipe you can't make with your own inventory alone also
    /// considers NEARBY CHESTS. Craftable if player + chests together have enough; on click,
    /// your items are consumed first, then chest items are pulled as needed and the result
    /// is added to your inventory (anything that doesn't fit is dropped).
    ///
    /// Only takes over when the player's own inventory is not enough.
    /// </summary>
    [HarmonyPatch]
    internal static class CraftFromChests
    {
        /// <summary>
        /// Runs after the game's own check and never turns a true result false. It only raises
        /// false to true when player stock plus chest stock covers every requirement.
        /// </summary>
        [HarmonyPatch(typeof(InventoryUI), "IsCraftable")]
        [HarmonyPostfix]
        private static void IsCraftablePostfix(InventoryUI __instance, InventoryItem item, ref bool __result)
        {
            // A result that is already true needs no chest help, and a recipe with no requirement
            // array keeps the game's answer.
            if (__result || __instance == null || item == null || item.requirements == null)
            {
                return;
            }
            if (Plugin.CraftFromChests == null || !Plugin.CraftFromChests.Value)
            {
                return;
            }

            List<(float dist, Chest chest)> nearby = FindNearbyChests();
            // With no chest in range, the game's false result stands.
            if (nearby.Count == 0)
            {
                return;
            }

            __result = HasAllRequirements(__instance, nearby, item.requirements);
        }

        /// <summary>
        /// Returning false skips the game's CraftItem entirely. Returning true lets the game's
        /// method run as if this patch were absent.
        /// </summary>
        [HarmonyPatch(typeof(InventoryUI), "CraftItem")]
        [HarmonyPrefix]
        private static bool CraftItemPrefix(InventoryUI __instance, InventoryItem item)
        {
            if (__instance == null || item == null || item.requirements == null)
            {
                return true;
            }
            if (Plugin.CraftFromChests == null || !Plugin.CraftFromChests.Value)
            {
                return true;
            }

            // If the player already has everything, let the vanilla craft go.
            if (PlayerHasAll(__instance, item.requirements))
            {
                // The game's own craft handles this case, so nothing here touches chests.
                return true;
            }

            List<(float dist, Chest chest)> nearby = FindNearbyChests();
            // Affordability is checked again at click time with a freshly built chest list instead
            // of relying on the earlier craftable check.
            if (nearby.Count == 0 || !HasAllRequirements(__instance, nearby, item.requirements))
            {
                return true;
            }

            // Consume each requirement: player's stock first, then chests.
            for (int r = 0; r < item.requirements.Length; r++)
            {
                InventoryItem.CraftRequirement req = item.requirements[r];
                // Null entries and non-positive amounts are skipped, the same way the counting
                // helpers skip them, so the check and the payment agree.
                if (req == null || req.item == null || req.amount <= 0)
                {
                    continue;
                }
                int remaining = req.amount;
                // Example: a requirement of 10 with 6 held by the player. ConsumeFromPlayer
                // returns 6, so 4 are pulled from the chests, nearest first. HasAllRequirements
                // already confirmed the combined total.
                remaining -= ConsumeFromPlayer(__instance, req.item.id, remaining);
                if (remaining > 0)
                {
                    ConsumeFromChests(nearby, req.item.id, remaining);
                }
            }

            // Add the crafted item to the inventory; drop whatever doesn't fit.
            int craft = item.craftAmount > 0 ? item.craftAmount : 1;
            // The result is a new instance filled from the recipe item with the craft count, not
            // the recipe object itself. A craftAmount of 0 or less yields 1.
            InventoryItem crafted = ScriptableObject.CreateInstance<InventoryItem>();
            crafted.Copy(item, craft);
            // AddItemToInventory returns the amount that did not fit. That remainder is dropped by
            // item id.
            int leftover = __instance.AddItemToInventory(crafted);
            if (leftover > 0)
            {
                ClientSend.DropItem(item.id, leftover);
            }

            // The inventory and craftable list are recomputed because both player and chest stock
            // just changed.
            UiHelpers.RefreshInventory();
            if (__instance.CraftingUi != null)
            {
                __instance.CraftingUi.UpdateCraftables();
            }
            UiSfx.Instance?.PlayClick();
            AutoEquip.RequestArmorCheck();
            // False keeps the game's CraftItem from running, which would otherwise charge the
            // requirements a second time.
            return false;
        }

        /// <summary>
        /// One list is shared by every search to avoid allocating per call. Each call to
        /// FindNearbyChests clears it, so a caller must finish with the result before searching
        /// again.
        /// </summary>
        private static readonly List<(float dist, Chest chest)> NearbyBuffer = new List<(float dist, Chest chest)>();

        /// <summary>
        /// Builds the list of chests that may be read and emptied: only exact Chest instances that
        /// have cells, are not in use, are not open, and lie within the radius. The list is sorted
        /// by distance.
        /// </summary>
        private static List<(float dist, Chest chest)> FindNearbyChests()
        {
            NearbyBuffer.Clear();
            Dictionary<int, Chest> map = ChestManager.Instance != null ? ChestManager.Instance.chests : null;
            if (map == null || PlayerMovement.Instance == null)
            {
                return NearbyBuffer;
            }

            Vector3 origin = PlayerMovement.Instance.transform.position;
            // Falls back to a radius of 12 when the quick-stack setting is not bound. Crafting
            // range and quick-stack range share this setting.
            float radius = Plugin.QuickStackRadius != null ? Plugin.QuickStackRadius.Value : 12f;
            foreach (KeyValuePair<int, Chest> kv in map)
            {
                Chest chest = kv.Value;
                // The exact-type comparison excludes any subclass of Chest. Chests marked in use
                // are skipped, and so are open chests in the next check.
                if (chest == null || chest.GetType() != typeof(Chest) || chest.cells == null || chest.inUse)
                {
                    continue;
                }
                if (ChestManager.Instance.IsChestOpen(chest.id))
                {
                    continue;
                }
                float d = Vector3.Distance(origin, chest.transform.position);
                if (d > radius)
                {
                    continue;
                }
                NearbyBuffer.Add((d, chest));
            }
            // Sorting by ascending distance makes ConsumeFromChests empty the nearest chests
            // first. For example, distances 10, 3, 7 become 3, 7, 10.
            NearbyBuffer.Sort((a, b) => a.dist.CompareTo(b.dist));
            return NearbyBuffer;
        }

        /// <summary>
        /// True when the player's Inventory cells alone cover every valid requirement. An empty
        /// requirement array gives true.
        /// </summary>
        private static bool PlayerHasAll(InventoryUI ui, InventoryItem.CraftRequirement[] reqs)
        {
            for (int r = 0; r < reqs.Length; r++)
            {
                InventoryItem.CraftRequirement req = reqs[r];
                if (req == null || req.item == null || req.amount <= 0)
                {
                    continue;
                }
                if (CountInPlayer(ui, req.item.id) < req.amount)
                {
                    return false;
                }
            }
            return true;
        }

        private static bool HasAllRequirements(InventoryUI ui, List<(float dist, Chest chest)> chests, InventoryItem.CraftRequirement[] reqs)
        {
            for (int r = 0; r < reqs.Length; r++)
            {
                InventoryItem.CraftRequirement req = reqs[r];
                if (req == null || req.item == null || req.amount <= 0)
                {
                    continue;
                }
                // The total adds the player's stock to every listed chest. Example: need 8, player
                // 5, chests 4, so have is 9 and the requirement passes.
                int have = CountInPlayer(ui, req.item.id) + CountInChests(chests, req.item.id);
                if (have < req.amount)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Sums the stack amounts of one item id across cells of type Inventory only. Locked slots
        /// are counted too, because consumption may use them in its second pass.
        /// </summary>
        private static int CountInPlayer(InventoryUI ui, int itemId)
        {
            int n = 0;
            if (ui.cells == null)
            {
                return 0;
            }
            for (int i = 0; i < ui.cells.Count; i++)
            {
                InventoryCell cell = ui.cells[i];
                if (cell == null || cell.cellType != InventoryCell.CellType.Storage || cell.currentItem == null)
                {
                    continue;
                }
                if (cell.currentItem.id == itemId)
                {
                    n += cell.currentItem.amount;
                }
            }
            return n;
        }

        private static int CountInChests(List<(float dist, Chest chest)> chests, int itemId)
        {
            int n = 0;
            for (int c = 0; c < chests.Count; c++)
            {
                Chest chest = chests[c].chest;
                // Scans up to chestSize when it is positive, never past the cells array. A
                // chestSize of 0 or less means the whole array. Example: 30 cells with chestSize
                // 20 scans 20, and chestSize 40 scans 30.
                int limit = Mathf.Min(chest.cells.Length, chest.chestSize > 0 ? chest.chestSize : chest.cells.Length);
                for (int i = 0; i < limit; i++)
                {
                    InventoryItem item = chest.cells[i];
                    if (item == null)
                    {
                        continue;
                    }
                    if (item.id == itemId && item.amount > 0)
                    {
                        n += item.amount;
                    }
                }
            }
            return n;
        }

        /// <summary>Consumes up to `needed` of itemId from the player's Inventory cells. Returns amount consumed.</summary>
        private static int ConsumeFromPlayer(InventoryUI ui, int itemId, int needed)
        {
            if (ui.cells == null || needed <= 0)
            {
                return 0;
            }
            int consumed = 0;
            // Pass 0 skips locked slots. Pass 1 includes them and is only reached while unlocked
            // stock has fallen short. Example: need 5 with 3 unlocked and 4 locked, so pass 0
            // takes 3 and pass 1 takes 2 from the locked slot.
            for (int pass = 0; pass < 2 && consumed < needed; pass++)
            {
                bool ignoreLock = pass == 1; // locked slots are only used as a last resort
                for (int i = 0; i < ui.cells.Count && consumed < needed; i++)
                {
                    InventoryCell cell = ui.cells[i];
                    if (cell == null || cell.cellType != InventoryCell.CellType.Storage || cell.currentItem == null)
                    {
                        continue;
                    }
                    if (!ignoreLock && SlotLock.IsLocked(cell))
                    {
                        continue;
                    }
                    if (cell.currentItem.id != itemId || cell.currentItem.amount <= 0)
                    {
                        continue;
                    }
                    // Takes the smaller of what is still needed and what this stack holds, so a
                    // stack is never driven below zero.
                    int take = Mathf.Min(needed - consumed, cell.currentItem.amount);
                    cell.currentItem.amount -= take;
                    consumed += take;
                    if (cell.currentItem.amount <= 0)
                    {
                        // An emptied stack is destroyed and the cell cleared before UpdateCell, so
                        // the cell redraws as empty.
                        Object.Destroy(cell.currentItem);
                        cell.currentItem = null;
                    }
                    cell.UpdateCell();
                }
            }
            return consumed;
        }

        /// <summary>Consumes up to `needed` of itemId from chests, syncing each touched cell.</summary>
        private static int ConsumeFromChests(List<(float dist, Chest chest)> chests, int itemId, int needed)
        {
            // A needed value of 0 or less fails both loop conditions at once and returns 0.
            int consumed = 0;
            for (int c = 0; c < chests.Count && consumed < needed; c++)
            {
                Chest chest = chests[c].chest;
                int limit = Mathf.Min(chest.cells.Length, chest.chestSize > 0 ? chest.chestSize : chest.cells.Length);
                for (int i = 0; i < limit && consumed < needed; i++)
                {
                    InventoryItem item = chest.cells[i];
                    if (item == null || item.id != itemId || item.amount <= 0)
                    {
                        continue;
                    }
                    int take = Mathf.Min(needed - consumed, item.amount);
                    item.amount -= take;
                    consumed += take;
                    if (item.amount <= 0)
                    {
                        Object.Destroy(item);
                        chest.cells[i] = null;
                    }
                    // A cell emptied above is now null and is sent as id -1 with amount 0.
                    // Otherwise the new id and reduced amount are sent. One message goes out per
                    // touched cell.
                    InventoryItem after = chest.cells[i];
                    ClientSend.ChestUpdate(chest.id, i, after != null ? after.id : -1, after != null ? after.amount : 0);
                }
            }
            return consumed;
        }
    }
}
