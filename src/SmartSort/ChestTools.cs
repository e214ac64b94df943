/*
 * Chest tools: deposit matching items into the open chest, quick-stack them into nearby closed
 * chests, or sort the open chest, each triggered by a hotkey or by buttons drawn over the chest
 * window. Every operation builds a ChestTarget, an index-based view of one chest's slots. Deposit
 * or SortTarget then edits the target and records changed indexes in Dirty. Commit sends one
 * network update per dirty slot, and Finish refreshes the inventory and shows a toast. Commit must
 * follow the edit so the sent values match the final slot contents.
 */
using System.Collections.Generic;
using UnityEngine;

namespace SmartSort
{
    // Client-side chest tools. Moving items between the player's own backpack/hotbar and a chest is the same
    // cell reassignment the inventory sorter does, only the destination is a chest's cells, so every changed
    // cell goes out through ClientSend.ChestUpdate (one packet per cell).
    internal static class ChestTools
    {
        /// <summary>
        /// Styles are built lazily inside Draw, because GUI styles can only be created during an
        /// OnGUI pass.
        /// </summary>
        private static GUIStyle _btnStyle;
        private static GUIStyle _keyStyle;

        public static void OnUpdate()
        {
            if (UiHelpers.Typing() || SettingsMenu.IsOpen)
                return;

            // The same key does two things: with a chest window open it deposits into that chest,
            // otherwise it quick-stacks into nearby chests.
            if (Plugin.QuickStackKey != null && Plugin.QuickStackKey.Value != KeyCode.None && Input.GetKeyDown(Plugin.QuickStackKey.Value))
            {
                if (TryGetOpenChest(out Chest chest, out ChestUI ui))
                    DepositIntoOpenChest();
                else
                    QuickStackNearby();
            }

            if (Plugin.SortChestKey != null && Plugin.SortChestKey.Value != KeyCode.None && Input.GetKeyDown(Plugin.SortChestKey.Value))
                SortOpenChest();
        }

        // Buttons over an open chest window: deposit what stacks with the chest, or sort the chest itself.
        public static void Draw()
        {
            if (!TryGetOpenChest(out Chest _, out ChestUI ui))
                return;
            if (!UiHelpers.TryGetScreenRect(ui, out Rect panel))
                return;

            MuckModsShared.Ob.Ensure();
            // Rebuilt whenever missing or when its background texture is gone, so the buttons
            // never draw with an empty background.
            if (_btnStyle == null || _btnStyle.normal.background == null)
            {
                _btnStyle = MakeButtonStyle();
                _keyStyle = new GUIStyle(MuckModsShared.Ob.Chip)
                {
                    fontSize = 12,
                    normal = { background = MuckModsShared.Ob.Outline(new Color(0f, 0f, 0f, 0f), new Color(0.08f, 0.07f, 0.04f, 0.55f)), textColor = MuckModsShared.Ob.Ink }
                };
            }

            // Places the button row 8 px above the chest panel. Example: panel.y 300 → y 246. A
            // panel near the top (panel.y 20) clamps to 4, so the row stays on screen.
            float y = Mathf.Max(4f, panel.y - 46f - 8f);
            float x = panel.x;
            var depositRect = new Rect(x, y, 230f, 46f);
            KeyCode depositKey = Plugin.QuickStackKey != null ? Plugin.QuickStackKey.Value : KeyCode.None;
            // With a key bound, the trailing spaces leave room on the right of the button for the
            // key label drawn below.
            string depositLabel = depositKey == KeyCode.None ? "DEPOSIT MATCHING" : "DEPOSIT MATCHING        ";
            if (GUI.Button(depositRect, depositLabel, MuckModsShared.Ob.Primary))
                DepositIntoOpenChest();
            // The key label is drawn only during Repaint, so it adds no controls to layout or
            // input passes and cannot take the button's clicks.
            if (depositKey != KeyCode.None && Event.current.type == EventType.Repaint)
            {
                string keyText = depositKey.ToString().ToUpperInvariant();
                // The label is at least 22 px wide and grows with the key name's text width plus 4
                // px padding.
                float keyWidth = Mathf.Max(22f, _keyStyle.CalcSize(new GUIContent(keyText)).x + 4f);
                GUI.Label(new Rect(depositRect.xMax - keyWidth - 14f, depositRect.y + 12f, keyWidth, 22f), keyText, _keyStyle);
            }
            if (GUI.Button(new Rect(x + 230f + 8f, y, 160f, 46f), "SORT CHEST", _btnStyle))
                SortOpenChest();
        }

        // The chest window the player currently has open, with its live cell array.
        private static bool TryGetOpenChest(out Chest chest, out ChestUI ui)
        {
            chest = null;
            ui = null;

            OtherInput other = OtherInput.Instance;
            if (other == null || !UiHelpers.InventoryOpen())
                return false;
            // Counts as an open chest only while the inventory is open in chest crafting state
            // with a current chest. The window must also be a ChestUI with cells, active in the
            // hierarchy.
            if (other.craftingState != OtherInput.CraftingState.ITEM_CHEST || other.currentChest == null)
                return false;

            ui = other.chest as ChestUI;
            chest = other.currentChest;
            return ui != null && ui.cells != null && ui.gameObject.activeInHierarchy;
        }

        // One chest reachable through a uniform view, so the same logic serves a chest with an open window and
        // one that is reachable but closed. Dirty is filled with the slot indexes that need network updates.
        private sealed class ChestTarget
        {
            /// <summary>
            /// Id used in every network update for this chest.
            /// </summary>
            public int ChestId;
            /// <summary>
            /// Number of slots the view exposes; Get, Set, CellId and Usable take indexes 0 to
            /// Count-1.
            /// </summary>
            public int Count;
            public System.Func<int, InventoryItem> Get;
            public System.Action<int, InventoryItem> Set;
            /// <summary>
            /// Maps a view index to the slot id the update carries. An open window uses each cell's
            /// cellId, while a closed chest uses the raw array index.
            /// </summary>
            public System.Func<int, int> CellId; // the id the server uses for this slot
            public System.Func<int, bool> Usable; // false for locked slots
            /// <summary>
            /// Indexes edited since the view was made; a HashSet, so a slot touched twice still
            /// gets one update.
            /// </summary>
            public readonly HashSet<int> Dirty = new HashSet<int>();
        }

        // An open chest: the active chest cells of its window.
        private static ChestTarget TargetFromOpenChest(Chest chest, ChestUI ui)
        {
            var cells = new List<InventoryCell>();
            foreach (InventoryCell c in ui.cells)
            {
                // Keeps only active cells of chest type, so the indexes are positions in this
                // filtered list, not in ui.cells.
                if (c != null && c.gameObject.activeSelf && c.cellType == InventoryCell.CellType.CHEST)
                    cells.Add(c);
            }
            return new ChestTarget
            {
                ChestId = chest.id,
                Count = cells.Count,
                Get = i => cells[i].currentItem,
                Set = (i, item) =>
                {
                    cells[i].currentItem = item;
                    cells[i].UpdateCell();
                },
                CellId = i => cells[i].cellId,
                Usable = i => true
            };
        }

        // A closed chest: its cell array itself, limited to chestSize slots, skipping locked ones.
        private static ChestTarget TargetFromClosedChest(Chest chest)
        {
            // Example: 30 cells with chestSize 20 → 20 slots. A chestSize of 0 or less uses the
            // whole array.
            int count = System.Math.Min(chest.cells.Length, chest.chestSize > 0 ? chest.chestSize : chest.cells.Length);
            return new ChestTarget
            {
                ChestId = chest.id,
                Count = count,
                Get = i => chest.cells[i],
                Set = (i, item) => chest.cells[i] = item,
                CellId = i => i,
                Usable = i => chest.locked == null || i >= chest.locked.Length || !chest.locked[i]
            };
        }

        // Stores every player item the open chest already holds, topping up partial stacks first, then into the
        // first usable empty slot. Hotbar items are included only by the dedicated setting so a user who
        // keeps food in the hotbar is not surprised by it leaving.
        public static void DepositIntoOpenChest()
        {
            if (!TryGetOpenChest(out Chest chest, out ChestUI ui) || InventoryUI.Instance.currentMouseItem != null)
                return;
            ChestTarget target = TargetFromOpenChest(chest, ui);
            // Commit runs only after Deposit has finished every source, so each dirty slot is sent
            // once with its final contents.
            int moved = Deposit(target, GetSourceCells());
            Commit(target);
            Finish(moved, moved > 0 ? $"Deposited {moved} item{(moved == 1 ? "" : "s")}" : "Nothing matching to deposit");
        }

        public static void SortOpenChest()
        {
            if (!TryGetOpenChest(out Chest chest, out ChestUI ui) || InventoryUI.Instance.currentMouseItem != null)
                return;
            ChestTarget target = TargetFromOpenChest(chest, ui);
            SortTarget(target);
            // Read before Commit, which sends the updates but leaves Dirty filled. Zero means the
            // chest was already in sorted order.
            int changed = target.Dirty.Count;
            Commit(target);
            UiSfx.Instance?.PlayClick();
            Toast.Show(changed > 0 ? "Chest sorted" : "Chest already sorted", 1.6f);
        }

        // Deposits matching items into every closed chest within the configured radius, nearest first.
        public static void QuickStackNearby()
        {
            if (ChestManager.Instance?.chests == null || PlayerMovement.Instance == null || InventoryUI.Instance == null)
                return;
            if (InventoryUI.Instance.currentMouseItem != null)
                return;

            Vector3 pos = PlayerMovement.Instance.transform.position;
            float radius = Plugin.QuickStackRadius.Value;
            var near = new List<(float dist, Chest chest)>();
            foreach (KeyValuePair<int, Chest> pair in ChestManager.Instance.chests)
            {
                Chest ch = pair.Value;
                // Only objects whose exact type is Chest qualify; derived chest types are skipped.
                if (ch == null || ch.GetType() != typeof(Chest) || ch.cells == null)
                    continue;
                float d = Vector3.Distance(pos, ch.transform.position);
                if (d > radius)
                    continue;
                // Quick stack writes the chest's array directly. If another player has that chest open, that
                // player's window already owns the live cells, so skipping it avoids editing both at once.
                if (ch.inUse || ChestManager.Instance.IsChestOpen(ch.id))
                    continue;
                near.Add((d, ch));
            }
            if (near.Count == 0)
            {
                Toast.Show("No chests nearby", 1.6f);
                return;
            }
            // Nearest first, so the closest matching chests are topped up before farther ones.
            near.Sort((a, b) => a.dist.CompareTo(b.dist));

            // One source list serves every chest. Cells emptied by an earlier chest hold null and
            // are skipped, and partly moved stacks carry their remainder on to the next chest.
            List<InventoryCell> sources = GetSourceCells();
            int moved = 0;
            int chests = 0;
            foreach ((float _, Chest chest) in near)
            {
                ChestTarget target = TargetFromClosedChest(chest);
                int before = moved;
                moved += Deposit(target, sources);
                Commit(target);
                // A chest counts only when it took at least one item.
                if (moved > before)
                    chests++;
            }
            Finish(moved, moved > 0 ? $"Quick stacked {moved} item{(moved == 1 ? "" : "s")} into {chests} chest{(chests == 1 ? "" : "s")}  ·  within {Plugin.QuickStackRadius.Value:0} m" : "Nothing matching in nearby chests");
        }

        private static List<InventoryCell> GetSourceCells()
        {
            InventoryUI ui = InventoryUI.Instance;
            var sources = new List<InventoryCell>();
            foreach (InventoryCell c in InventorySorter.GetBackpackCells(ui))
            {
                if (!SlotLock.IsLocked(c))
                    sources.Add(c);
            }
            if (Plugin.DepositIncludeHotbar.Value)
            {
                foreach (InventoryCell c in InventorySorter.GetHotbarCells(ui))
                {
                    if (!SlotLock.IsLocked(c))
                        sources.Add(c);
                }
            }

            return sources;
        }

        // Moves every player item whose kind is already in the chest. Stackable sources are topped up first so
        // a stack does not occupy a second chest slot needlessly. Emptied source items are destroyed and their
        // cell cleared before it is repainted.
        private static int Deposit(ChestTarget target, List<InventoryCell> sources)
        {
            int moved = 0;
            foreach (InventoryCell src in sources)
            {
                InventoryItem it = src.currentItem;
                // Skips empty cells and items with no amount left.
                if (it == null || it.amount <= 0)
                    continue;
                bool stackable = it.stackable && it.max > 1;
                if (Plugin.DepositOnlyStackables.Value && !stackable)
                    continue;
                // Only kinds the chest already holds are deposited, so a chest never starts
                // collecting a new kind of item.
                if (!ChestContains(target, it.id))
                    continue;

                int before = it.amount;
                // Only stackables can be topped up; for the rest the second loop parks the whole item in the
                // first usable empty slot.
                if (stackable)
                {
                    // Tops up usable partial stacks of the same id. Example: 30 wood into a stack
                    // at 80/100 → add 20, leaving 10 in hand.
                    for (int i = 0; i < target.Count && it.amount > 0; i++)
                    {
                        InventoryItem existing = target.Get(i);
                        if (existing == null || existing.id != it.id || existing.amount >= existing.max || !target.Usable(i))
                            continue;
                        int add = System.Math.Min(existing.max - existing.amount, it.amount);
                        existing.amount += add;
                        it.amount -= add;
                        target.Set(i, existing);
                        target.Dirty.Add(i);
                    }
                }
                if (it.amount > 0)
                {
                    // The remainder, or a whole non-stackable item, moves as one object into the
                    // first usable empty slot, and the source cell is cleared.
                    for (int i = 0; i < target.Count; i++)
                    {
                        if (target.Get(i) != null || !target.Usable(i))
                            continue;
                        target.Set(i, it);
                        target.Dirty.Add(i);
                        // The item object itself now lives in the chest, so it is not destroyed
                        // here.
                        src.currentItem = null;
                        src.UpdateCell();
                        it = null;
                        break;
                    }
                }

                // Example: 30 wood, 20 topped up, 10 left with no empty slot → moved 20. If the 10
                // found a slot, it is null and moved is 30.
                moved += before - (it != null ? System.Math.Max(0, it.amount) : 0);
                if (it != null)
                {
                    if (it.amount <= 0)
                    {
                        // A stack fully used up by top-ups is destroyed and its cell cleared; its
                        // amount now lives in the chest's existing stacks.
                        Object.Destroy(it);
                        src.currentItem = null;
                    }
                    src.UpdateCell();
                }
            }
            return moved;
        }

        private static bool ChestContains(ChestTarget target, int itemId)
        {
            for (int i = 0; i < target.Count; i++)
            {
                InventoryItem it = target.Get(i);
                if (it != null && it.id == itemId)
                    return true;
            }

            return false;
        }

        // Repack the chest compactly: merge stacks, order by category and tier. The whole usable region is
        // rewritten, with the empty slots at the end.
        private static void SortTarget(ChestTarget target)
        {
            // Snapshot of each slot's id and amount before anything changes; merging edits amounts
            // in place, so this is the only record of the old state.
            var original = new (int id, int amount)[target.Count];
            var items = new List<InventoryItem>();
            for (int i = 0; i < target.Count; i++)
            {
                InventoryItem it = target.Get(i);
                original[i] = it == null ? (-1, 0) : (it.id, it.amount);
                // Locked slots are left out of the item list and skipped when writing back, so
                // their contents stay exactly where they are.
                if (it != null && target.Usable(i))
                    items.Add(it);
            }

            var merged = new List<InventoryItem>();
            foreach (InventoryItem it in items)
            {
                // Pours a stackable item into earlier items of the same id with room. Example: 60
                // and 70 stone with max 100 → the first reaches 100, the second keeps 30.
                if (it.stackable && it.max > 1)
                {
                    foreach (InventoryItem m in merged)
                    {
                        if (it.amount <= 0)
                            break;
                        if (m.id != it.id || m.amount >= m.max)
                            continue;
                        int add = System.Math.Min(m.max - m.amount, it.amount);
                        m.amount += add;
                        it.amount -= add;
                    }
                }
                if (it.amount > 0)
                    merged.Add(it);
                else
                    Object.Destroy(it);
            }

            merged.Sort(CompareForChest);
            int next = 0;
            for (int i = 0; i < target.Count; i++)
            {
                if (!target.Usable(i))
                    continue;
                // Fills usable slots in sorted order and writes null into the rest, so gaps end up
                // at the end of the usable region.
                InventoryItem placed = next < merged.Count ? merged[next++] : null;
                target.Set(i, placed);
                var now = placed == null ? (-1, 0) : (placed.id, placed.amount);
                // Marks a slot only when its id or amount differs from the snapshot, so an already
                // sorted chest sends no updates.
                if (now.Item1 != original[i].id || now.Item2 != original[i].amount)
                    target.Dirty.Add(i);
            }
        }

        // Chests are storage, not a backpack: order by what the item is, then by tier within a group.
        private static int CategoryRank(InventoryItem it)
        {
            switch (it.type)
            {
                // Lower rank sorts first: building pieces, seeds, pickaxes, axes, saws and
                // consumables come ahead of the groups tested below.
                case InventoryItem.ItemType.BUILD: return 0;
                case InventoryItem.ItemType.CROP_SEED: return 1;
                case InventoryItem.ItemType.PICKAXE: return 2;
                case InventoryItem.ItemType.AXE: return 3;
                case InventoryItem.ItemType.SAW: return 4;
                case InventoryItem.ItemType.CONSUMABLE: return 5;
                default:
                    // These tests run in order, so armour is ranked before the tag checks. Items
                    // with the Material tag go last at 11, after the catch-all rank 10.
                    if (it.IsArmour()) return 6;
                    if (it.tag == InventoryItem.ItemTag.GunItem) return 7; // ammo
                    if (Plugin.IsFood(it)) return 8;
                    if (it.type == InventoryItem.ItemType.MELEE || it.type == InventoryItem.ItemType.RANGED) return 9;
                    if (it.tag == InventoryItem.ItemTag.Material) return 11; // equipment was already caught above
                    return 10;
            }
        }

        private static int CompareForChest(InventoryItem a, InventoryItem b)
        {
            // Orders by category, then higher tier first, then name ignoring case, then larger
            // amount first. Example: two tier 2 axes named alike place the bigger stack first.
            int rank = CategoryRank(a).CompareTo(CategoryRank(b));
            if (rank != 0)
                return rank;
            rank = b.tier.CompareTo(a.tier);
            if (rank != 0)
                return rank;
            rank = string.Compare(a.name, b.name, System.StringComparison.OrdinalIgnoreCase);
            if (rank != 0)
                return rank;
            return b.amount.CompareTo(a.amount);
        }

        private static void Commit(ChestTarget target)
        {
            foreach (int index in target.Dirty)
            {
                InventoryItem it = target.Get(index);
                // An empty slot is sent as id -1 with amount 0.
                ClientSend.ChestUpdate(target.ChestId, target.CellId(index),
                    it != null ? it.id : -1, it != null ? it.amount : 0);
            }
        }

        private static void Finish(int moved, string message)
        {
            // Refreshes the inventory and plays the sound only when something moved; the toast
            // always shows, so the player also learns when nothing matched.
            if (moved > 0)
            {
                UiHelpers.RefreshInventory();
                UiSfx.Instance?.PlayPickup();
            }
            Toast.Show(message, 2f);
        }

        private static GUIStyle MakeButtonStyle()
        {
            Color dark = MuckModsShared.Ob.Panel;
            return new GUIStyle(MuckModsShared.Ob.Button)
            {
                normal = { background = MuckModsShared.Ob.Outline(dark, MuckModsShared.Ob.Stroke), textColor = MuckModsShared.Ob.Text },
                hover = { background = MuckModsShared.Ob.Outline(dark, MuckModsShared.Ob.Gold), textColor = MuckModsShared.Ob.Gold },
                active = { background = MuckModsShared.Ob.Outline(dark, MuckModsShared.Ob.Gold), textColor = MuckModsShared.Ob.Gold }
            };
        }
    }
}
