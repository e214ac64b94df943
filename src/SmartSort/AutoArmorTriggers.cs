/*
 * Harmony postfixes on inventory pickup and crafting that queue a delayed best-armour check
 * whenever the added or crafted item is armour. Harmony binds each postfix's item parameter by
 * name to the patched method's argument of the same name.
 */
using HarmonyLib;
using UnityEngine;

namespace SmartSort
{
    // Picking up or crafting armour is the moment the player has decided they want that gear, so these are the
    // places where putting the best pieces on is expected rather than a surprise.
    [HarmonyPatch]
    internal static class AutoArmorTriggers
    {
        [HarmonyPatch(typeof(InventoryUI), "AddItemToInventory")]
        [HarmonyPostfix]
        private static void AfterPickup(InventoryItem item)
        {
            // Only queues a request; the delay in RequestArmorCheck lets the picked-up item land
            // in a cell before the armour scan runs.
            if (item != null && item.IsArmour())
                AutoEquip.RequestArmorCheck();
        }

        [HarmonyPatch(typeof(InventoryUI), "CraftItem")]
        [HarmonyPostfix]
        private static void AfterCraft(InventoryItem item)
        {
            // Same trigger for crafted armour, so a freshly crafted piece is considered as soon as
            // it reaches the inventory.
            if (item != null && item.IsArmour())
                AutoEquip.RequestArmorCheck();
        }
    }
}
