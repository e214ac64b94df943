/*
 * Lets the player toggle a lock on inventory slots and draws a padlock on locked ones. Each lock
 * is a key made of a list letter plus an index. The keys live in a set that is loaded lazily from,
 * and saved back to, a comma-separated config value. OnUpdate toggles the cell most recently
 * entered by the pointer, which SlotHoverPatch tracks. IsLocked lets crafting consumption save
 * locked slots for last. Draw paints an outline and padlock during the GUI repaint, either over
 * inventory and armor cells or, with the inventory closed, over the hotbar.
 */
using System;
using System.Collections.Generic;
using HarmonyLib;
using UnityEngine;

namespace SmartSort
{
    /// <summary>
    /// Lock inventory slots. Hover a slot in the open inventory and press LockSlotKey to
    /// toggle its lock; locked slots show a gold padlock. Keyed by cell list + index.
    /// </summary>
    internal static class SlotLock
    {
        /// <summary>Key format: "c12" = Inventory cell 12, "a2" = armor cell 2.</summary>
        private static readonly HashSet<string> Locked = new HashSet<string>(StringComparer.Ordinal);
        /// <summary>
        /// Set on the first load that finds the config entry. Later outside changes to that value
        /// are not read again.
        /// </summary>
        private static bool _loaded;
        private static Texture2D _lockTex;

        internal static InventoryCell Hovered;

        /// <summary>
        /// Example: "c3, c12,,a0" yields c3, c12 and a0. Empty entries are dropped and spaces are
        /// trimmed.
        /// </summary>
        private static void EnsureLoaded()
        {
            if (_loaded || Plugin.LockedSlots == null)
            {
                return;
            }
            _loaded = true;
            Locked.Clear();
            string[] parts = Plugin.LockedSlots.Value.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < parts.Length; i++)
            {
                Locked.Add(parts[i].Trim());
            }
        }

        private static void Save()
        {
            // Keys are written in the set's enumeration order, not sorted.
            Plugin.LockedSlots.Value = string.Join(",", Locked);
            Plugin.Instance?.Config.Save();
        }

        /// <summary>
        /// Armor cells are checked before inventory cells. A cell in neither list gives null and
        /// can't be locked. Keys are positional, so a lock stays with the slot index, not with the
        /// item in it.
        /// </summary>
        private static string KeyFor(InventoryCell cell)
        {
            InventoryUI ui = InventoryUI.Instance;
            if (ui == null || cell == null)
            {
                return null;
            }
            if (ui.armorCells != null)
            {
                int a = Array.IndexOf(ui.armorCells, cell);
                if (a >= 0)
                {
                    return "a" + a;
                }
            }
            if (ui.cells != null)
            {
                int c = ui.cells.IndexOf(cell);
                if (c >= 0)
                {
                    return "c" + c;
                }
            }
            return null;
        }

        public static bool IsLocked(InventoryCell cell)
        {
            EnsureLoaded();
            string k = KeyFor(cell);
            return k != null && Locked.Contains(k);
        }

        /// <summary>
        /// Toggles only on the key press, with the inventory open, no text field active, and a
        /// storage cell (backpack, hotbar or armour) hovered.
        /// </summary>
        public static void OnUpdate()
        {
            if (Plugin.LockSlotKey == null || Plugin.LockSlotKey.Value == KeyCode.None || !Input.GetKeyDown(Plugin.LockSlotKey.Value))
            {
                return;
            }
            if (UiHelpers.Typing() || !UiHelpers.InventoryOpen() || Hovered == null)
            {
                return;
            }
            if (Hovered.cellType != InventoryCell.CellType.Storage)
            {
                return;
            }
            EnsureLoaded();
            string k = KeyFor(Hovered);
            if (k == null)
            {
                return;
            }
            // Remove returns true when the key was present, so one call both tests and unlocks. A
            // missing key is added back, which locks the slot.
            bool lockedNow = !Locked.Remove(k);
            if (lockedNow)
            {
                Locked.Add(k);
            }
            // Every toggle writes the config at once, so locks persist without a separate save
            // step.
            Save();
            UiSfx.Instance?.PlayClick();
            Toast.Show(lockedNow ? "Slot locked" : "Slot unlocked", 1.4f);
        }

        /// <summary>Draws the padlock over every locked slot (runs on Repaint).</summary>
        public static void Draw()
        {
            // The GUI method is called for several event types. Drawing only during Repaint avoids
            // repeating the work for layout and input events.
            if (Event.current.type != EventType.Repaint)
            {
                return;
            }
            EnsureLoaded();
            // With no locks there is nothing to draw, and the texture is never created.
            if (Locked.Count == 0)
            {
                return;
            }
            InventoryUI ui = InventoryUI.Instance;
            if (ui == null)
            {
                return;
            }
            EnsureTexture();

            if (UiHelpers.InventoryOpen())
            {
                if (ui.cells != null)
                {
                    for (int i = 0; i < ui.cells.Count; i++)
                    {
                        DrawLockOn(ui.cells[i]);
                    }
                }
                if (ui.armorCells != null)
                {
                    for (int i = 0; i < ui.armorCells.Length; i++)
                    {
                        DrawLockOn(ui.armorCells[i]);
                    }
                }
            }
            else
            {
                // Inventory closed: draw over the hotbar's HUD cells, using the backing cells for the lock state
                Hotbar hotbar = Hotbar.Instance;
                // HUD cells are the visible hotbar, and the backing cells are the ones IsLocked
                // can key. Index i of one pairs with index i of the other, up to the shorter
                // length.
                InventoryCell[] hudCells = hotbar != null ? HotbarAccess.HudCells(hotbar) : null;
                InventoryCell[] backingCells = hotbar != null ? HotbarAccess.Cells(hotbar) : null;
                if (hudCells == null || backingCells == null)
                {
                    return;
                }
                int n = Math.Min(hudCells.Length, backingCells.Length);
                for (int i = 0; i < n; i++)
                {
                    if (IsLocked(backingCells[i]) && UiHelpers.TryGetScreenRect(hudCells[i], out Rect r))
                    {
                        DrawIcon(r);
                    }
                }
            }
        }

        private static void DrawLockOn(InventoryCell cell)
        {
            if (cell == null || !IsLocked(cell))
            {
                return;
            }
            if (UiHelpers.TryGetScreenRect(cell, out Rect r))
            {
                DrawIcon(r);
            }
        }

        private static void DrawIcon(Rect cellRect)
        {
            // A one-pixel outline built from four thin rectangles: top, bottom, left and right
            // edges of the cell.
            Texture2D gold = MuckModsShared.Ob.Solid(new Color(0.91f, 0.7f, 0.29f, 0.6f));
            GUI.DrawTexture(new Rect(cellRect.x, cellRect.y, cellRect.width, 1f), gold);
            GUI.DrawTexture(new Rect(cellRect.x, cellRect.yMax - 1f, cellRect.width, 1f), gold);
            GUI.DrawTexture(new Rect(cellRect.x, cellRect.y, 1f, cellRect.height), gold);
            GUI.DrawTexture(new Rect(cellRect.xMax - 1f, cellRect.y, 1f, cellRect.height), gold);

            // The badge side is 30% of the cell width, clamped to 14..22. Examples: width 60 gives
            // 18, width 40 gives 14, width 100 gives 22.
            float badge = Mathf.Clamp(cellRect.width * 0.30f, 14f, 22f);
            Rect badgeRect = new Rect(cellRect.x + 3f, cellRect.y + 3f, badge, badge);
            GUI.DrawTexture(badgeRect, MuckModsShared.Ob.Solid(MuckModsShared.Ob.Gold));
            // The padlock is 62% of the badge wide and 16/14 as tall, matching the texture's
            // shape, and is centred in the badge. Example: badge 18 gives about 11.2 by 12.8.
            float padW = badge * 0.62f;
            float padH = padW * (16f / 14f);
            GUI.DrawTexture(new Rect(badgeRect.x + (badge - padW) * 0.5f, badgeRect.y + (badge - padH) * 0.5f, padW, padH), _lockTex);
        }

        private static void EnsureTexture()
        {
            if (_lockTex != null)
            {
                return;
            }
            const int w = 14;
            const int h = 16; // aspect 7:8 matches the shape below
            // Created without mipmaps. HideAndDontSave keeps it out of the hierarchy and out of
            // scene saving, so it lives until explicitly destroyed.
            Texture2D t = new Texture2D(w, h, TextureFormat.RGBA32, false);
            t.filterMode = FilterMode.Bilinear;
            t.hideFlags = HideFlags.HideAndDontSave;
            _lockTex = t;

            Color clear = new Color(0f, 0f, 0f, 0f);
            Color dark = new Color32(20, 17, 10, 255);
            for (int y = 0; y < h; y++)
            {
                for (int x = 0; x < w; x++)
                {
                    Color c = clear;
                    // Unity's SetPixel row 0 is the bottom row, so the body fills the lower rows
                    // and the shackle sits above it.
                    if (y <= 8) // body y0..8 (14x9)
                    {
                        c = dark;
                        if ((x == 6 || x == 7) && y >= 3 && y <= 5)
                        {
                            c = clear; // keyhole
                        }
                    }
                    else // shackle: ring centered (6.5,9), outer 5, inner 3, closed at the top
                    {
                        float dx = x - 6.5f;
                        float dy = y - 9f;
                        float d = Mathf.Sqrt(dx * dx + dy * dy);
                        // dy >= 0 keeps only the upper half of the ring, starting at the body's
                        // top row, which forms an arch.
                        if (d >= 3f && d <= 5f && dy >= 0f)
                        {
                            c = dark;
                        }
                    }
                    t.SetPixel(x, y, c);
                }
            }
            // Apply uploads the pixels. Without it the SetPixel writes would not appear when
            // drawn.
            t.Apply();
        }
    }

    /// <summary>Tracks the hovered inventory/hotbar cell so SlotLock knows which slot "LockSlotKey" targets.</summary>
    [HarmonyPatch]
    internal static class SlotHoverPatch
    {
        /// <summary>
        /// Fires for any InventoryCell, hotbar cells included. OnUpdate filters by cell type before
        /// toggling.
        /// </summary>
        [HarmonyPatch(typeof(InventoryCell), "OnPointerEnter")]
        [HarmonyPostfix]
        private static void Enter(InventoryCell __instance)
        {
            SlotLock.Hovered = __instance;
        }

        [HarmonyPatch(typeof(InventoryCell), "OnPointerExit")]
        [HarmonyPostfix]
        private static void Exit(InventoryCell __instance)
        {
            // Clears only when leaving the tracked cell, so an exit that arrives after entering a
            // new cell doesn't erase the new one.
            if (SlotLock.Hovered == __instance)
            {
                SlotLock.Hovered = null;
            }
        }
    }
}
