/*
 * Switches the hotbar to the best gathering tool while the attack button is held on a resource,
 * then back to the earlier slot, and swaps better armour from the bag into the armour slots when
 * asked. OnUpdate is the per-frame entry. It first handles a pending armour check set by
 * RequestArmorCheck, then runs the throttled tool logic. The tool logic goes LookTarget →
 * SwitchToToolFor → BetterTool, with SwitchBack once gathering ends. Two fields tie this together:
 * _switchedSlot and _returnSlot. While _switchedSlot is non-negative, the mod owns the current
 * selection and still owes a switch back to _returnSlot.
 */
using System;
using System.Collections.Generic;
using UnityEngine;

namespace SmartSort
{
    // Automatically picks the player's tools (axe / pickaxe / saw). While the player hits a resource the mod
    // switches to the matching tool from the hotbar, preferring one whose tier is high enough, then higher damage,
    // and switches back to the previously held slot once the action ends. It also puts on the best armour after
    // pickup or crafting.
    internal static class AutoEquip
    {
        /// <summary>
        /// Ray length in world units for finding the looked-at target; anything farther counts as
        /// no target, which lets the return delay run out.
        /// </summary>
        private const float ReachDistance = 7f;
        /// <summary>
        /// Seconds of unscaled time between tool checks, so the raycast and hotbar scan run at most
        /// about eight times a second instead of every frame.
        /// </summary>
        private const float ToolCheckInterval = 0.12f;

        private static float _nextToolCheck;
        /// <summary>
        /// Shared, reused hit buffer, so no array is allocated per check; a ray that crosses more
        /// than 16 colliders silently drops the extra hits.
        /// </summary>
        private static readonly RaycastHit[] _hitBuffer = new RaycastHit[16];

        private static int _returnSlot = -1;   // the slot to hand back to once the action ends
        private static int _switchedSlot = -1; // the slot we auto-selected (-1 when we hold our own choice)
        /// <summary>
        /// Unscaled time of the last check that found a resource under the crosshair; UpdateTool
        /// measures the return delay from this.
        /// </summary>
        private static float _lastResourceTime;

        // One-shot "put the best armour on" request, set by pickup and crafting. It is handled a moment later,
        // once the inventory already holds the item.
        private static float _armorCheckAt = -1f;

        private static readonly string[] SetBonusMaterials = { "Wolfskin", "Chunkium bar" };

        public static void RequestArmorCheck()
        {
            // Each call moves the deadline to 0.15 s from now, so a burst of pickups yields a
            // single check after the last one, by which time the item sits in the inventory.
            _armorCheckAt = Time.unscaledTime + 0.15f;
        }

        public static void OnUpdate()
        {
            if (_armorCheckAt > 0f && Time.unscaledTime >= _armorCheckAt)
            {
                // Cleared before equipping, so the request runs exactly once even when the armour
                // setting is off or EquipBestArmor returns early.
                _armorCheckAt = -1f;
                if (Plugin.AutoEquipBestArmor.Value)
                    EquipBestArmor();
            }

            if (Plugin.AutoEquipBestTool.Value)
                UpdateTool();
        }

        /// <summary>
        /// True only when the hotbar and player exist, no text field, inventory, settings menu or
        /// map has focus, and the cursor is locked. A missing PlayerStatus does not block tools;
        /// only a known-dead player does.
        /// </summary>
        private static bool CanUseTools()
        {
            if (Hotbar.Instance == null || PlayerMovement.Instance == null || UiHelpers.Typing())
                return false;
            if (UiHelpers.InventoryOpen() || SettingsMenu.IsOpen || Cursor.lockState != CursorLockMode.Locked)
                return false;
            if (Map.Instance != null && Map.Instance.active)
                return false;
            return PlayerStatus.Instance == null || !PlayerStatus.Instance.IsPlayerDead();
        }

        private static void UpdateTool()
        {
            Hotbar hotbar = Hotbar.Instance;

            // The player picked something else on their own: forget any pending return.
            if (_switchedSlot >= 0 && hotbar != null && HotbarAccess.GetActive(hotbar) != _switchedSlot)
            {
                _switchedSlot = -1;
                _returnSlot = -1;
            }

            // The manual-change check above runs on every call, before this throttle, so a
            // player's own slot choice is honoured at once. The throttle only limits raycasts and
            // switching.
            if (Time.unscaledTime < _nextToolCheck || !CanUseTools())
                return;
            _nextToolCheck = Time.unscaledTime + ToolCheckInterval;

            // Only while the attack button is actually held, but never while a window, the settings menu,
            // the cursor, or the map has input (the check above already handles those).
            bool attacking = Input.GetKey(InputManager.leftClick);
            // Releasing the button yields no target, so a held tool stays selected until the
            // return delay expires rather than snapping back on every release.
            Hitable hit = attacking ? LookTarget() : null;
            var resource = hit as HitableResource;
            if (resource != null)
            {
                _lastResourceTime = Time.unscaledTime;
                SwitchToToolFor(resource);
            }
            else if (_switchedSlot >= 0)
            {
                // Looking at a mob or another player means the gathering has ended.
                bool attackingActor = hit is HitableMob || hit is HitableActor;
                float delay = Plugin.AutoToolReturnDelay.Value;
                // Example: delay 1.5, last resource seen at 10.0, now 11.7 → 1.7 > 1.5, so the
                // earlier slot comes back. At 11.2 the tool is kept.
                if (attackingActor || Time.unscaledTime - _lastResourceTime > delay)
                    SwitchBack();
            }
        }

        // What the player is looking at: a raycast from the camera that ignores triggers, taking the nearest hit
        // whose object is not the player's own model.
        private static Hitable LookTarget()
        {
            Transform cam = PlayerMovement.Instance.GetPlayerCamTransform();
            if (cam == null)
            {
                // Falls back to the main camera when the player's camera transform is unavailable;
                // with neither, there is no target.
                Camera main = Camera.main;
                cam = main != null ? main.transform : null;
            }
            if (cam == null)
                return null;

            // ~0 tests every layer; trigger colliders are ignored so invisible volumes do not
            // block the view.
            int count = Physics.RaycastNonAlloc(new Ray(cam.position, cam.forward), _hitBuffer, ReachDistance, ~0,
                QueryTriggerInteraction.Ignore);
            Collider own = PlayerMovement.Instance.GetPlayerCollider();
            Transform ownRoot = PlayerMovement.Instance.transform;

            float best = float.MaxValue;
            Hitable bestHit = null;
            for (int i = 0; i < count; i++)
            {
                RaycastHit h = _hitBuffer[i];
                if (h.collider == null || h.collider == own || h.collider.transform.IsChildOf(ownRoot))
                    continue;
                // RaycastNonAlloc does not return hits in distance order, so each hit is compared
                // against the nearest found so far. This cheap check also skips the parent lookup
                // for farther hits.
                if (h.distance >= best)
                    continue;
                // Looks upward through parents, so hitting a child collider of a tree or rock
                // still resolves to its Hitable.
                Hitable hitable = h.collider.GetComponentInParent<Hitable>();
                if (hitable != null)
                {
                    best = h.distance;
                    bestHit = hitable;
                }
            }
            return bestHit;
        }

        private static void SwitchToToolFor(HitableResource resource)
        {
            InventoryItem.ItemType needed = resource.compatibleItem;
            // Only these three tool kinds are handled; any other compatible item type leaves the
            // selection alone.
            if (needed != InventoryItem.ItemType.Axe && needed != InventoryItem.ItemType.Pickaxe
                && needed != InventoryItem.ItemType.Saw)
                return;

            Hotbar hotbar = Hotbar.Instance;
            InventoryItem current = hotbar.currentItem;

            // The player already holds the right tool at a high enough tier.
            if (current != null && current.type == needed && current.tier >= resource.minTier)
                return;

            int bestSlot = -1;
            InventoryItem best = null;
            InventoryCell[] cells = HotbarAccess.Cells(hotbar);
            // Scans every hotbar cell for the needed type. Because BetterTool needs a strict win,
            // the lowest-numbered slot survives a full tie.
            for (int i = 0; i < cells.Length; i++)
            {
                InventoryItem it = cells[i]?.currentItem;
                if (it == null || it.type != needed)
                    continue;
                if (best == null || BetterTool(it, best, resource.minTier))
                {
                    bestSlot = i;
                    best = it;
                }
            }

            if (bestSlot < 0 || bestSlot == HotbarAccess.GetActive(hotbar))
                return;
            // Only switch when the replacement is a real improvement: it meets the tier that the held tool
            // misses, or it does more damage. Landing on an equal tool would still count as having changed
            // the selection and would send the player back afterwards.
            if (current != null && current.type == needed && best.tier < resource.minTier && best.resourceDamage <= current.resourceDamage)
                return;

            // The return slot is recorded only on the first switch. Example: holding slot 2, hit a
            // tree → axe in slot 0 (return 2). Then hit a rock → pickaxe in slot 1, and the return
            // slot stays 2.
            if (_switchedSlot < 0)
                _returnSlot = HotbarAccess.GetActive(hotbar);

            SetActive(bestSlot);
            _switchedSlot = bestSlot;
        }

        // True when 'a' is the better tool: tiers that satisfy the resource beat ones that do not, then higher
        // damage, then higher tier.
        private static bool BetterTool(InventoryItem a, InventoryItem b, int minTier)
        {
            // Example with minTier 2: a is tier 1 with damage 50, b is tier 2 with damage 20. Only
            // b satisfies the tier, so a is not better despite its damage.
            bool okA = a.tier >= minTier;
            bool okB = b.tier >= minTier;
            if (okA != okB)
                return okA;
            if (a.resourceDamage != b.resourceDamage)
                return a.resourceDamage > b.resourceDamage;
            return a.tier > b.tier;
        }

        private static void SwitchBack()
        {
            // Copied before both fields are reset, so the state is cleared even when the slot
            // cannot be restored.
            int slot = _returnSlot;
            _returnSlot = -1;
            _switchedSlot = -1;

            Hotbar hotbar = Hotbar.Instance;
            // Restores only a slot that still exists and is not already active; otherwise the
            // selection is left as is.
            if (hotbar != null && slot >= 0 && slot < HotbarAccess.Cells(hotbar).Length && slot != HotbarAccess.GetActive(hotbar))
                SetActive(slot);
        }

        private static void SetActive(int slot)
        {
            HotbarAccess.SetActive(Hotbar.Instance, slot);
        }

        // --- Automatic armour ---

        // The first crafting requirement of a piece is taken as its material, which is how the wolfskin and
        // chunkium sets are told apart.
        private static int MaterialId(InventoryItem it)
        {
            // Returns -1 for an item with no first requirement. Such a piece never matches a
            // material, so it never forms a bonus set.
            if (it?.requirements == null || it.requirements.Length == 0 || it.requirements[0].item == null)
                return -1;
            return it.requirements[0].item.id;
        }

        // True when all equipment slots hold armour from the same named material. Swapping a piece out of a full
        // wolfskin or chunkium set for something more protective would cost the set bonus.
        private static bool WearingBonusSet(InventoryCell[] armorCells)
        {
            // A null first cell or an empty first slot ends the test with no set; every other slot
            // must then hold a piece whose first requirement has the same item id.
            if (armorCells == null || armorCells.Length == 0)
                return false;
            InventoryItem first = armorCells[0].currentItem;
            int material = MaterialId(first);
            if (material < 0)
                return false;
            for (int i = 0; i < armorCells.Length; i++)
            {
                if (armorCells[i]?.currentItem == null || MaterialId(armorCells[i].currentItem) != material)
                    return false;
            }
            // The set only counts when that shared material's name is one of SetBonusMaterials; a
            // full set of any other material allows swaps.
            string name = first.requirements[0].item.name;
            return Array.IndexOf(SetBonusMaterials, name) >= 0;
        }

        // Swaps the best armour from the bag into each armour slot and reports each change through
        // PlayerStatus.UpdateArmor.
        public static void EquipBestArmor()
        {
            InventoryUI ui = InventoryUI.Instance;
            // Does nothing while an item is held on the mouse, so a swap never fights a drag in
            // progress.
            if (ui?.armorCells == null || ui.currentMouseItem != null || PlayerStatus.Instance == null)
                return;
            if (WearingBonusSet(ui.armorCells))
                return;

            // Locked cells are reserved, even when empty, so armour swaps must not take from or put old gear
            // into them.
            var pool = new List<InventoryCell>();
            // Candidate source cells are the unlocked backpack and hotbar cells. The same list
            // also receives the old pieces, since swaps only exchange contents.
            foreach (InventoryCell c in InventorySorter.GetBackpackCells(ui))
            {
                if (!SlotLock.IsLocked(c))
                    pool.Add(c);
            }
            foreach (InventoryCell c in InventorySorter.GetHotbarCells(ui))
            {
                if (!SlotLock.IsLocked(c))
                    pool.Add(c);
            }

            var equipped = new List<string>();
            foreach (InventoryCell armorCell in ui.armorCells)
            {
                // Each armour slot's first tag names the body part it accepts; untagged or locked
                // armour slots are left untouched.
                if (armorCell == null || armorCell.tags == null || armorCell.tags.Length == 0 || SlotLock.IsLocked(armorCell))
                    continue;

                InventoryItem.ItemTag slotTag = armorCell.tags[0];
                InventoryItem currentWorn = armorCell.currentItem;
                // An empty slot scores -1, so any armour piece with armour 0 or more counts as an
                // upgrade there.
                int currentArmor = currentWorn != null ? currentWorn.armor : -1;

                InventoryCell bestCell = null;
                foreach (InventoryCell c in pool)
                {
                    InventoryItem it = c.currentItem;
                    if (it == null || it.tag != slotTag || !it.IsArmour())
                        continue;
                    // Needs a strictly higher armour value than the current best, so among equal
                    // pieces the first one in pool order wins, and an equal piece never replaces
                    // what is worn.
                    int best = bestCell != null ? bestCell.currentItem.armor : currentArmor;
                    if (it.armor > best)
                        bestCell = c;
                }
                if (bestCell == null)
                    continue;

                // Swap the two items, then tell UpdateArmor which item now covers this body part.
                InventoryItem equipping = bestCell.currentItem;
                armorCell.currentItem = equipping;
                // The worn piece (or null) goes into the cell the new piece came from, so the swap
                // needs no free bag slot.
                bestCell.currentItem = currentWorn;
                armorCell.UpdateCell();
                bestCell.UpdateCell();

                // The armour cell's position among its siblings is passed as the armour slot
                // index, paired with the new item's id.
                PlayerStatus.Instance.UpdateArmor(armorCell.transform.GetSiblingIndex(), equipping.id);
                equipped.Add(equipping.name);
            }

            if (equipped.Count > 0)
            {
                UiSfx.Instance?.PlayArmor();
                UiHelpers.RefreshInventory();
                Toast.Show("Equipped " + string.Join(", ", equipped.ToArray()), 2.6f);
            }
        }
    }
}
