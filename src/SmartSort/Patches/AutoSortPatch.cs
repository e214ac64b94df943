/*
 * Re-sorts the whole inventory after each item is added, but only when the auto-sort-on-pickup
 * option is on and Plugin.CanSortNow allows it.
 */
using HarmonyLib;
using UnityEngine;

namespace SmartSort.Patches
{
    [HarmonyPatch(typeof(InventoryUI), "AddItemToInventory")]
    static class AutoSortPatch
    {
        [HarmonyPostfix]
        static void Postfix()
        {
            if (Plugin.AutoSortOnPickup != null && Plugin.AutoSortOnPickup.Value && Plugin.CanSortNow())
                InventorySorter.Sort();
        }
    }
}
