/*
 * Binds every setting to the BepInEx config, applies the Harmony patches, and runs the per-frame
 * input loop for the settings window, the sort hotkey and quick drop. It also owns the food
 * ordering that both the sorter and the food list use: custom ranks come first, then name tiers
 * and stats. SaveFoodPriorityOrder and ResetDefaults write their changes to disk immediately
 * through the plugin instance.
 */
using System;
using System.Collections.Generic;
using BepInEx;
using BepInEx.Configuration;
using BepInEx.Logging;
using HarmonyLib;
using UnityEngine;

namespace SmartSort
{
    [BepInPlugin(PluginGuid, PluginName, PluginVersion)]
    public class Plugin : BaseUnityPlugin
    {
        public const string PluginGuid = "com.smartsort.muck";
        public const string PluginName = "SmartSort";
        public const string PluginVersion = "1.4.0";

        /// <summary>
        /// Set in Awake. The static helpers save config through it and skip saving while it is
        /// null.
        /// </summary>
        internal static Plugin Instance { get; private set; }
        internal static ManualLogSource LogSource { get; private set; }

        internal static ConfigEntry<KeyCode> SortKey { get; private set; }
        internal static ConfigEntry<KeyCode> SettingsMenuKey { get; private set; }
        internal static ConfigEntry<bool> AutoSortOnPickup { get; private set; }
        internal static ConfigEntry<bool> RightClickQuickMove { get; private set; }
        internal static ConfigEntry<bool> DirectSwapOnClick { get; private set; }
        internal static ConfigEntry<KeyCode> DropKey { get; private set; }

        /// <summary>Comma-separated food names in priority order. Empty = auto-sort by heal/hunger.</summary>
        internal static ConfigEntry<string> FoodPriorityOrder { get; private set; }

        /// <summary>
        /// Seven entries, Slot1 to Slot7, which the sorter reads in index order, so index 0 has the
        /// highest priority.
        /// </summary>
        internal static ConfigEntry<HotbarSlotCategory>[] SlotPriorities { get; private set; }

        /// <summary>Comma-separated keys of the locked slots, as SlotLock writes them.</summary>
        internal static ConfigEntry<string> LockedSlots { get; private set; }
        internal static ConfigEntry<KeyCode> LockSlotKey { get; private set; }
        internal static ConfigEntry<bool> AutoEquipBestArmor { get; private set; }
        internal static ConfigEntry<bool> AutoEquipBestTool { get; private set; }
        internal static ConfigEntry<float> AutoToolReturnDelay { get; private set; }
        internal static ConfigEntry<bool> QuickEatEnabled { get; private set; }
        internal static ConfigEntry<KeyCode> QuickEatKey { get; private set; }
        internal static ConfigEntry<bool> CraftFromChests { get; private set; }
        internal static ConfigEntry<float> QuickStackRadius { get; private set; }

        private Harmony _harmony;

        private void Awake()
        {
            Instance = this;
            LogSource = Logger;

            SortKey = Config.Bind(
                "General",
                "SortKey",
                KeyCode.R,
                "Hotkey to sort your itembar according to your slot priorities.");

            SettingsMenuKey = Config.Bind(
                "General",
                "SettingsMenuKey",
                KeyCode.F6,
                "Hotkey to toggle the in-game SmartSort Settings window.");

            AutoSortOnPickup = Config.Bind(
                "General",
                "AutoSortOnPickup",
                false,
                "If true, automatically sorts your itembar whenever you pick up an item.");

            RightClickQuickMove = Config.Bind(
                "General",
                "RightClickQuickMove",
                false,
                "If true, plain Right Click (without Shift) also quick-moves items / equips armor " +
                "instead of splitting stacks.");

            DirectSwapOnClick = Config.Bind(
                "General",
                "DirectSwapOnClick",
                true,
                "If true, clicking an occupied slot while holding an item picked up from an empty slot " +
                "directly swaps the two items instead of leaving the second item on your pointer.");

            DropKey = Config.Bind(
                "General",
                "DropKey",
                KeyCode.Q,
                "Drops 1 of the held itembar item while the inventory is closed (hold Ctrl to drop the whole stack).");

            FoodPriorityOrder = Config.Bind(
                "FoodPriority",
                "CustomOrder",
                string.Empty,
                "Comma-separated food item names in priority order (#1 first). " +
                "Empty uses default (RGB/Gulpon mushroom first, then best heal+hunger).");

            // Needs one value per slot entry, because the loop below indexes it by slot.
            // ResetDefaults repeats the same list.
            HotbarSlotCategory[] defaults =
            {
                HotbarSlotCategory.Sword,
                HotbarSlotCategory.Bow,
                HotbarSlotCategory.Pickaxe,
                HotbarSlotCategory.Axe,
                HotbarSlotCategory.None,
                HotbarSlotCategory.None,
                HotbarSlotCategory.None,
            };

            SlotPriorities = new ConfigEntry<HotbarSlotCategory>[7];
            for (int i = 0; i < SlotPriorities.Length; i++)
            {
                // Config.Bind returns the stored value when the key already exists, so these
                // defaults apply only to new entries.
                SlotPriorities[i] = Config.Bind(
                    "ItembarPriority",
                    $"Slot{i + 1}",
                    defaults[i],
                    $"Priority #{i + 1} item type for the itembar (compacts automatically if missing).");
            }

            LockedSlots = Config.Bind(
                "SlotLock",
                "LockedSlots",
                string.Empty,
                "Locked slots, comma-separated (c = inventory cell, a = armor cell, then its index).");

            LockSlotKey = Config.Bind(
                "SlotLock",
                "LockSlotKey",
                KeyCode.L,
                "Hotkey to lock or unlock the hovered inventory slot.");

            AutoEquipBestArmor = Config.Bind(
                "AutoEquip",
                "AutoEquipBestArmor",
                true,
                "If true, puts on the best armour after an armour pickup or craft (keeps a full set bonus).");

            AutoEquipBestTool = Config.Bind(
                "AutoEquip",
                "AutoEquipBestTool",
                true,
                "If true, selects the best itembar tool while you hit a resource, then switches back.");

            AutoToolReturnDelay = Config.Bind(
                "AutoEquip",
                "AutoToolReturnDelay",
                1.5f,
                "Seconds after the last resource hit before switching back to the earlier slot.");

            QuickEatEnabled = Config.Bind(
                "QuickEat",
                "QuickEatEnabled",
                true,
                "If true, the quick eat key eats the best itembar food and returns to the slot held before.");

            QuickEatKey = Config.Bind(
                "QuickEat",
                "QuickEatKey",
                KeyCode.H,
                "Hotkey to quick eat.");

            CraftFromChests = Config.Bind(
                "Chests",
                "CraftFromChests",
                true,
                "If true, crafting also uses materials from closed chests nearby.");

            QuickStackRadius = Config.Bind(
                "Chests",
                "QuickStackRadius",
                12f,
                "How near, in metres, a chest must be to be used.");

            // Patches every Harmony-annotated class in this assembly under the plugin GUID.
            // OnDestroy uses the same instance to remove them.
            _harmony = new Harmony(PluginGuid);
            _harmony.PatchAll();
            LogSource.LogInfo($"{PluginName} v{PluginVersion} loaded. Press {SortKey.Value} to sort, {SettingsMenuKey.Value} for settings.");
        }

        private void Update()
        {
            // These calls run every frame before the chat check, so they keep working while
            // the player types.
            Patches.DirectSwapPatch.OnUpdate();
            SettingsMenu.MaintainCursor();
            AutoEquip.OnUpdate();
            QuickEat.OnUpdate();
            SlotLock.OnUpdate();

            // While chat is being typed in, keystrokes are text, so the settings, sort and drop
            // keys are all ignored.
            if (ChatBox.Instance != null && ChatBox.Instance.typing)
                return;

            if (Input.GetKeyDown(SettingsMenuKey.Value))
                SettingsMenu.Toggle();

            if (Input.GetKeyDown(SortKey.Value))
            {
                // The sort key does nothing while an item is held on the pointer.
                if (CanSortNow())
                    InventorySorter.Sort();
            }

            QuickDrop.OnUpdate();
        }

        private void OnGUI()
        {
            SettingsMenu.Draw();
            SlotLock.Draw();
            Toast.Draw();
        }

        /// <summary>
        /// Returns true only when an inventory UI exists, nothing is on the pointer and chat is not
        /// being typed in. The chat check is repeated here so the result holds for any caller.
        /// </summary>
        internal static bool CanSortNow()
        {
            if (InventoryUI.Instance == null)
                return false;

            if (InventoryUI.Instance.currentMouseItem != null)
                return false;

            if (ChatBox.Instance != null && ChatBox.Instance.typing)
                return false;

            return true;
        }

        /// <summary>All food-like items (type or tag set to Food), sorted per settings.</summary>
        internal static List<InventoryItem> GetOrderedFoodList()
        {
            List<InventoryItem> foods = new List<InventoryItem>();
            IEnumerable<InventoryItem> source;
            // Prefers the item registry once it has entries. Otherwise it falls back to every
            // loaded InventoryItem object, inactive ones included.
            if (ItemManager.Instance != null && ItemManager.Instance.allItems != null && ItemManager.Instance.allItems.Count > 0)
                source = ItemManager.Instance.allItems.Values;
            else
                source = Resources.FindObjectsOfTypeAll<InventoryItem>();

            // Names are deduplicated ignoring case, keeping the first item found for each name.
            // Items without a name are dropped.
            HashSet<string> seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (InventoryItem item in source)
            {
                if (item == null) continue;
                if (item.type != InventoryItem.ItemType.Food && item.tag != InventoryItem.ItemTag.Food) continue;
                if (string.IsNullOrEmpty(item.name)) continue;
                if (!seen.Add(item.name)) continue;
                foods.Add(item);
            }

            // The custom rank map is parsed once and shared by every comparison in this sort.
            Dictionary<string, int> customRanks = ParseFoodPriorityMap();
            foods.Sort((a, b) => CompareFoodWithRanks(a, b, customRanks));
            return foods;
        }

        internal static Dictionary<string, int> ParseFoodPriorityMap()
        {
            // Maps each trimmed name to its position, ignoring case. Duplicates and blank pieces
            // take no rank, so "X, x ,,Y" gives X=0 and Y=1. A missing entry or a blank value
            // gives an empty map, which leaves the ordering to the default rules.
            Dictionary<string, int> map = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            if (FoodPriorityOrder == null || string.IsNullOrWhiteSpace(FoodPriorityOrder.Value))
                return map;

            string[] names = FoodPriorityOrder.Value.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            int rank = 0;
            for (int i = 0; i < names.Length; i++)
            {
                string name = names[i].Trim();
                if (string.IsNullOrEmpty(name) || map.ContainsKey(name)) continue;
                map[name] = rank++;
            }

            return map;
        }

        internal static void SaveFoodPriorityOrder(List<InventoryItem> orderedFoods)
        {
            // Null or unnamed items are left out, and the joined list replaces the whole stored
            // order.
            if (FoodPriorityOrder == null || orderedFoods == null) return;
            List<string> names = new List<string>(orderedFoods.Count);
            for (int i = 0; i < orderedFoods.Count; i++)
            {
                if (orderedFoods[i] != null && !string.IsNullOrEmpty(orderedFoods[i].name))
                    names.Add(orderedFoods[i].name);
            }
            FoodPriorityOrder.Value = string.Join(",", names);
            Instance?.Config.Save();
        }

        /// <summary>Negative if <paramref name="a"/> should sort before <paramref name="b"/>.</summary>
        internal static int CompareFoodWithRanks(InventoryItem a, InventoryItem b, Dictionary<string, int> customRanks)
        {
            // TryGetValue also sets 0 for unranked names, so ra and rb matter only when hasA or
            // hasB is true.
            int ra = 0, rb = 0;
            bool hasA = customRanks != null && a.name != null && customRanks.TryGetValue(a.name, out ra);
            bool hasB = customRanks != null && b.name != null && customRanks.TryGetValue(b.name, out rb);

            int cmp;

            if (hasA && hasB)
            {
                cmp = ra.CompareTo(rb);
                if (cmp != 0) return cmp;
            }
            else if (hasA != hasB)
            {
                // Ranked foods come before unranked foods
                return hasA ? -1 : 1;
            }

            // Ties and unranked pairs use the name tier first, then heal+hunger, then heal alone,
            // each highest first. Example: within one tier, a with heal 10 and hunger 5 (total 15)
            // against b with 8 and 10 (total 18) puts b first. Tier, rarity and then name break
            // any remaining ties.
            int tierA = GetDefaultFoodTier(a);
            int tierB = GetDefaultFoodTier(b);
            cmp = tierA.CompareTo(tierB);
            if (cmp != 0) return cmp;

            cmp = (b.heal + b.hunger).CompareTo(a.heal + a.hunger);
            if (cmp != 0) return cmp;

            cmp = b.heal.CompareTo(a.heal);
            if (cmp != 0) return cmp;

            cmp = b.tier.CompareTo(a.tier);
            if (cmp != 0) return cmp;
            cmp = b.rarity.CompareTo(a.rarity);
            if (cmp != 0) return cmp;
            return string.Compare(a.name, b.name, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>0 = RGB / Gulpon mushrooms, 1 = mushrooms, 2 = everything else.</summary>
        private static int GetDefaultFoodTier(InventoryItem item)
        {
            // Matches lowercased substrings anywhere in the name, testing tier 0 before the
            // broader mushroom check for tier 1. A null name falls to tier 2.
            string name = item.name != null ? item.name.ToLowerInvariant() : string.Empty;
            if (name.Contains("rgb") || name.Contains("rbg") || name.Contains("gulpon"))
                return 0;
            if (name.Contains("shroom") || name.Contains("mushroom"))
                return 1;
            return 2;
        }

        /// <summary>
        /// Restores the slot priorities, the three toggles and the food order, then saves. Key
        /// bindings keep their current values.
        /// </summary>
        internal static void ResetDefaults()
        {
            HotbarSlotCategory[] defaults =
            {
                HotbarSlotCategory.Sword,
                HotbarSlotCategory.Bow,
                HotbarSlotCategory.Pickaxe,
                HotbarSlotCategory.Axe,
                HotbarSlotCategory.None,
                HotbarSlotCategory.None,
                HotbarSlotCategory.None,
            };

            for (int i = 0; i < SlotPriorities.Length; i++)
                SlotPriorities[i].Value = defaults[i];

            AutoSortOnPickup.Value = false;
            RightClickQuickMove.Value = false;
            DirectSwapOnClick.Value = true;
            FoodPriorityOrder.Value = string.Empty;
            Instance?.Config.Save();
        }

        private void OnDestroy()
        {
            // Removes only the patches made under this plugin's Harmony id. The null check covers
            // an Awake that never reached patch creation.
            _harmony?.UnpatchAll(PluginGuid);
        }
    }
}
