/*
 * Draws the mod's settings panel with Unity's immediate-mode GUI. Draw runs on every GUI event: it
 * shows a dock button while the inventory backdrop is active and then draws the window through
 * GUI.Window, whose callback lays out the header, the tab bar, the active tab and a footer. Each
 * tab reads and writes BepInEx config entries on Plugin and saves the config after every change.
 * Drag reordering only works across events: row rectangles are recorded on Repaint, and the drag
 * handlers use them on the next MouseDown or MouseDrag. Textures and styles are built once, on the
 * first draw.
 */
using System;
using System.Collections.Generic;
using BepInEx.Configuration;
using UnityEngine;

namespace SmartSort
{
    /// <summary>
    /// The in-game settings window. Visible only while the inventory is open. Uses the
    /// legacy immediate-mode GUI so it needs no Canvas wiring.
    /// Has two tabs: Itembar Priority (with a live slot-layout preview) and Food Priority.
    /// </summary>
    internal static class SettingsMenu
    {
        /// <summary>
        /// Selects which tab body DrawWindowContents draws; only the UI changes it, and it persists
        /// across open and close.
        /// </summary>
        private enum SettingsTab { Itembar, FoodPriority }

        /// <summary>
        /// Fixed window size, used for the initial centering in Toggle and for the drag-strip width
        /// in DrawWindowContents.
        /// </summary>
        private const float WindowWidth = 530f;
        private const float WindowHeight = 610f;

        /// <summary>
        /// Whether the settings window is shown; Toggle, the close button and the dock button
        /// change it, and MaintainCursor reads it.
        /// </summary>
        private static bool _isOpen;
        /// <summary>
        /// Set on the first open so the window is centered only once; after that it keeps wherever
        /// the player dragged it.
        /// </summary>
        private static bool _positionInitialized;
        private static SettingsTab _activeTab = SettingsTab.Itembar;
        /// <summary>
        /// Current window rectangle; GUI.Window returns it updated after title-strip drags, and
        /// Draw stores it back here.
        /// </summary>
        private static Rect _windowRect = new Rect(200f, 90f, WindowWidth, WindowHeight);

        // Drag-to-reorder state for the priority lists (-1 = not dragging).
        private static int _draggingFoodIndex = -1;
        /// <summary>
        /// Index into Plugin.SlotPriorities of the row being dragged, or -1; DrawPriorityRow uses
        /// it to highlight that row.
        /// </summary>
        private static int _draggingSlotIndex = -1;
        /// <summary>
        /// Row rectangles captured during Repaint, parallel to the food list and to SlotPriorities;
        /// the drag handlers compare their counts before trusting them.
        /// </summary>
        private static readonly List<Rect> FoodRowRects = new List<Rect>();
        private static readonly List<Rect> SlotRowRects = new List<Rect>();
        /// <summary>
        /// Scroll offset of the food list; DrawFoodPriorityTab also moves it while a drag is near
        /// an edge.
        /// </summary>
        private static Vector2 _foodScrollPos;

        /// <summary>
        /// GUI.Window needs an integer id that stays the same from frame to frame; it is derived
        /// from a fixed string's hash.
        /// </summary>
        private static readonly int WindowId = "SmartSortSettingsWindow".GetHashCode();

        // Texture-based GUI styles.
        private static bool _stylesInitialized;
        /// <summary>
        /// All styles below are assigned in EnsureStyles and are null until the first Draw that
        /// gets past its early return.
        /// </summary>
        private static GUIStyle _windowStyle;
        private static GUIStyle _sectionBoxStyle;
        private static GUIStyle _foodCardStyle;
        private static GUIStyle _foodCardDragStyle;
        private static GUIStyle _gripStyle;
        private static GUIStyle _titleStyle;
        private static GUIStyle _badgeStyle;
        private static GUIStyle _sectionHeaderStyle;
        private static GUIStyle _mutedTextStyle;
        private static GUIStyle _rowLabelStyle;
        private static GUIStyle _chevronBtnStyle;
        private static GUIStyle _pillBtnStyle;
        private static GUIStyle _resetBtnStyle;
        private static GUIStyle _primaryBtnStyle;
        private static GUIStyle _closeBtnStyle;
        private static GUIStyle _dockBtnStyle;
        private static GUIStyle _slotCardStyle;
        private static GUIStyle _slotNumStyle;
        private static GUIStyle _slotCatStyle;
        private static GUIStyle _toggleRowTextStyle;
        private static GUIStyle _tabNormalStyle;
        private static GUIStyle _tabSelectedStyle;
        private static GUIStyle _foodStatsStyle;

        /// <summary>
        /// Every texture made by the Make*Tex helpers is added here.
        /// </summary>
        private static readonly List<Texture2D> CreatedTextures = new List<Texture2D>();
        /// <summary>
        /// Per-category accent textures for the preview bars and the priority pills; a category
        /// with no entry simply draws no bar.
        /// </summary>
        private static readonly Dictionary<HotbarSlotCategory, Texture2D> CategoryBarTextures = new Dictionary<HotbarSlotCategory, Texture2D>();

        /// <summary>
        /// Every HotbarSlotCategory value in declaration order; CycleCategory steps through this
        /// array with wrap-around.
        /// </summary>
        private static readonly HotbarSlotCategory[] Categories =
            (HotbarSlotCategory[])Enum.GetValues(typeof(HotbarSlotCategory));

        // Theme palette
        private static readonly Color BgDarkOak = Hex(30, 25, 21, 248);
        private static readonly Color BgInner = Hex(20, 17, 14, 235);
        private static readonly Color BgControl = Hex(43, 36, 30, 255);
        private static readonly Color BgControlHover = Hex(58, 48, 39, 255);
        private static readonly Color BgControlActive = Hex(34, 28, 23, 255);
        private static readonly Color TabActiveFill = Hex(59, 46, 26, 255);
        private static readonly Color BorderGold = Hex(197, 155, 67, 255);
        private static readonly Color BorderSubtle = Hex(70, 58, 46, 255);
        private static readonly Color TextPrimary = Hex(243, 236, 225, 255);
        private static readonly Color TextGold = Hex(229, 193, 106, 255);
        private static readonly Color TextMuted = Hex(168, 156, 142, 255);
        private static readonly Color EmeraldNormal = Hex(46, 139, 87, 255);
        private static readonly Color EmeraldHover = Hex(55, 164, 103, 255);
        private static readonly Color EmeraldActive = Hex(35, 109, 67, 255);

        /// <summary>
        /// Textures used directly with GUI.DrawTexture rather than through a style; built in
        /// EnsureStyles.
        /// </summary>
        private static Texture2D _goldDividerTex;
        private static Texture2D _toggleOnTex;
        private static Texture2D _toggleOffTex;
        private static Texture2D _toggleKnobTex;

        /// <summary>
        /// True once MaintainCursor has freed the cursor, so the relock in the else branch runs
        /// only once after closing.
        /// </summary>
        private static bool _cursorForced;

        public static bool IsOpen => _isOpen;

        /// <summary>Closes the window, as its close button does.</summary>
        public static void Close()
        {
            _isOpen = false;
        }

        /// <summary>
        /// The same three-part check Draw uses: the inventory instance exists and its backdrop
        /// object is active in the hierarchy.
        /// </summary>
        private static bool InventoryVisible()
        {
            return InventoryUI.Instance != null
                && InventoryUI.Instance.backDrop != null
                && InventoryUI.Instance.backDrop.activeInHierarchy;
        }

        /// <summary>
        /// While the settings window is open, keep the OS cursor shown and free so the player
        /// can click it; restore normal cursor lock when the panel closes.
        /// </summary>
        public static void MaintainCursor()
        {
            // Only the instance is checked here, not backdrop visibility.
            bool inventoryOpen = InventoryUI.Instance != null;

            // Re-applied each call while open, so anything else that hides or locks the cursor in
            // between is overridden again.
            if (_isOpen && inventoryOpen)
            {
                Cursor.visible = true;
                Cursor.lockState = CursorLockMode.None;
                OtherInput.lockCamera = true;
                _cursorForced = true;
            }
            else if (_cursorForced)
            {
                // Cleared first so the restore below happens once per close, even when the relock
                // condition is false.
                _cursorForced = false;
                // The cursor is relocked only when the inventory exists but its backdrop is
                // hidden; if the inventory is still showing, the cursor is left free for it.
                if (inventoryOpen && !InventoryVisible())
                {
                    Cursor.visible = false;
                    Cursor.lockState = CursorLockMode.Locked;
                    OtherInput.lockCamera = false;
                }
            }
        }

        /// <summary>
        /// Flips the window's visibility. On the first open it centers the window, clamped to at
        /// least 20 px from the top-left; for example, a 1920x1080 screen gives x = (1920 - 530) /
        /// 2 = 695 and y = (1080 - 610) / 2 = 235.
        /// </summary>
        public static void Toggle()
        {
            _isOpen = !_isOpen;
            // Later opens keep _windowRect as it was, so a dragged position survives closing.
            if (_isOpen && !_positionInitialized)
            {
                _positionInitialized = true;
                _windowRect = new Rect(
                    Mathf.Max(20f, (Screen.width - WindowWidth) * 0.5f),
                    Mathf.Max(20f, (Screen.height - WindowHeight) * 0.5f),
                    WindowWidth,
                    WindowHeight);
            }
        }

        /// <summary>
        /// Runs once per GUI event. The dock button appears only while the inventory backdrop is
        /// active. Once opened, the window keeps being drawn even if the backdrop later hides,
        /// until _isOpen is cleared.
        /// </summary>
        public static void Draw()
        {
            bool showContent = InventoryUI.Instance != null
                && InventoryUI.Instance.backDrop != null
                && InventoryUI.Instance.backDrop.activeInHierarchy;

            // Nothing to draw, so styles are not built and the early return avoids touching
            // GUI.skin.
            if (!showContent && !_isOpen)
                return;

            // Must come before any style is used; it builds everything on the first call only.
            EnsureStyles();

            if (showContent)
            {
                // Dock the menu trigger at the top-right.
                float dockTop = 20f;
                // The same button opens and closes the window, so its label follows the state.
                string dockLabel = _isOpen ? "Close Sort Settings" : "Sort Settings";
                if (GUI.Button(new Rect(Screen.width - 178f, dockTop, 158f, 34f), dockLabel, _dockBtnStyle))
                    Toggle();
            }

            if (!_isOpen)
                return;

            // An empty title is passed because the window style draws its own header; the returned
            // rect carries any drag applied by GUI.DragWindow.
            _windowRect = GUI.Window(WindowId, _windowRect, DrawWindowContents, string.Empty, _windowStyle);
        }

        /// <summary>
        /// Window callback. It lays out header, divider, tabs, tab body and footer in a vertical
        /// group, then sets the draggable strip. It runs for every event type, so layout calls must
        /// be the same on each pass.
        /// </summary>
        private static void DrawWindowContents(int id)
        {
            // rawType still reports MouseUp when the release happened outside the window and the
            // event was filtered, so a drag always ends even if the pointer left the window.
            if (Event.current.rawType == EventType.MouseUp)
            {
                _draggingFoodIndex = -1;
                _draggingSlotIndex = -1;
            }
            GUILayout.BeginVertical();

            // Header
            GUILayout.BeginHorizontal();
            GUILayout.Label("SMARTSORT", _titleStyle);
            GUILayout.Space(8f);
            // Shows the configured settings-menu key inside a small badge.
            GUILayout.Label(Plugin.SettingsMenuKey.Value.ToString(), _badgeStyle,
                GUILayout.Width(34f), GUILayout.Height(22f));
            GUILayout.FlexibleSpace();
            // Clears _isOpen directly; the cursor is handed back on the next MaintainCursor call.
            if (GUILayout.Button("✕", _closeBtnStyle, GUILayout.Width(28f), GUILayout.Height(26f)))
                _isOpen = false;
            GUILayout.EndHorizontal();

            GUILayout.Space(6f);
            {
                // Reserves a 1 px, full-width layout rect and stretches the divider texture over
                // it.
                Rect divRect = GUILayoutUtility.GetRect(1f, 1f, GUILayout.ExpandWidth(true));
                GUI.DrawTexture(divRect, _goldDividerTex);
            }
            GUILayout.Space(8f);

            // Tab bar
            GUILayout.BeginHorizontal();
            // The selected tab gets the filled style; clicking a tab only switches the body, it
            // changes no settings.
            if (GUILayout.Button("Itembar Priority",
                _activeTab == SettingsTab.Itembar ? _tabSelectedStyle : _tabNormalStyle,
                GUILayout.Width(145f), GUILayout.Height(28f)))
                _activeTab = SettingsTab.Itembar;

            GUILayout.Space(6f);
            if (GUILayout.Button("Food Priority",
                _activeTab == SettingsTab.FoodPriority ? _tabSelectedStyle : _tabNormalStyle,
                GUILayout.Width(135f), GUILayout.Height(28f)))
                _activeTab = SettingsTab.FoodPriority;
            GUILayout.FlexibleSpace();
            GUILayout.EndHorizontal();

            GUILayout.Space(8f);

            // Active tab content
            if (_activeTab == SettingsTab.Itembar)
                DrawItembarTab();
            else
                DrawFoodPriorityTab();

            GUILayout.Space(8f);

            // Reset + controls hint + Sort button
            GUILayout.BeginHorizontal();
            // Plugin.ResetDefaults decides what is reset; this panel reads the config values again
            // on the next draw.
            if (GUILayout.Button("Reset", _resetBtnStyle, GUILayout.Width(105f), GUILayout.Height(34f)))
                Plugin.ResetDefaults();

            GUILayout.FlexibleSpace();
            GUILayout.Label("Shift+Click: Move / Equip Armor", _mutedTextStyle, GUILayout.Height(34f));
            GUILayout.FlexibleSpace();

            // The label shows the configured sort hotkey next to the action.
            if (GUILayout.Button($"Sort Now ({Plugin.SortKey.Value})", _primaryBtnStyle,
                GUILayout.Width(145f), GUILayout.Height(34f)))
            {
                // Sorting runs only when Plugin.CanSortNow allows it; otherwise the click does
                // nothing.
                if (Plugin.CanSortNow())
                    InventorySorter.Sort();
            }
            GUILayout.EndHorizontal();

            GUILayout.EndVertical();

            // Only the top 36 px act as the title bar for dragging, and the right 46 px are left
            // out so the close button still receives its clicks.
            GUI.DragWindow(new Rect(0f, 0f, WindowWidth - 46f, 36f));
        }

        /// <summary>
        /// Itembar tab: a seven-slot preview, the reorderable priority rows, and three boolean
        /// options stored in config.
        /// </summary>
        private static void DrawItembarTab()
        {
            GUILayout.Label("ITEMBAR PREVIEW (COMPACTS IF MISSING)", _sectionHeaderStyle);
            GUILayout.Space(4f);
            // The preview reads SlotPriorities before the rows below can change them, so a change
            // made this event shows on the next repaint.
            DrawItembarPreview();

            GUILayout.Space(10f);
            GUILayout.Label("PRIORITY ORDER (DRAG ≡ TO REORDER)", _sectionHeaderStyle);
            GUILayout.Space(4f);

            GUILayout.BeginVertical(_sectionBoxStyle);

            // Layout rects are only final during Repaint, so the list is rebuilt only then; on
            // input events the rects from the last repaint are reused.
            if (Event.current.type == EventType.Repaint)
                SlotRowRects.Clear();

            // One row per entry in SlotPriorities; the index shown as "Priority N" is the array
            // position.
            for (int i = 0; i < Plugin.SlotPriorities.Length; i++)
            {
                DrawPriorityRow(i, Plugin.SlotPriorities[i]);
                // The horizontal group from DrawPriorityRow is the last layout rect, so this is
                // the full row area used for hit-testing.
                Rect rowRect = GUILayoutUtility.GetLastRect();
                if (Event.current.type == EventType.Repaint)
                    SlotRowRects.Add(rowRect);

                if (i < Plugin.SlotPriorities.Length - 1)
                    GUILayout.Space(4f);
            }

            // Called after all rows exist so it can compare SlotRowRects against the current entry
            // count.
            HandleSlotDrag();

            GUILayout.EndVertical();

            GUILayout.Space(8f);
            GUILayout.BeginVertical(_sectionBoxStyle);

            // DrawPillToggle returns the new state; the config is written, and saved, only when it
            // differs from the stored value.
            bool autoSort = DrawPillToggle(Plugin.AutoSortOnPickup.Value, "Auto-sort itembar on pickup");
            if (autoSort != Plugin.AutoSortOnPickup.Value)
            {
                Plugin.AutoSortOnPickup.Value = autoSort;
                // The save is skipped while Plugin.Instance is null, leaving the in-memory value
                // changed but not written to disk.
                Plugin.Instance?.Config.Save();
            }

            GUILayout.Space(5f);

            bool directSwap = DrawPillToggle(
                Plugin.DirectSwapOnClick.Value,
                "Direct swap on click (switch slots without pointer hold)");
            if (directSwap != Plugin.DirectSwapOnClick.Value)
            {
                Plugin.DirectSwapOnClick.Value = directSwap;
                Plugin.Instance?.Config.Save();
            }

            GUILayout.Space(5f);

            bool rightQuick = DrawPillToggle(
                Plugin.RightClickQuickMove.Value,
                "Plain Right-Click quick-move (instead of split)");
            if (rightQuick != Plugin.RightClickQuickMove.Value)
            {
                Plugin.RightClickQuickMove.Value = rightQuick;
                Plugin.Instance?.Config.Save();
            }

            GUILayout.EndVertical();
            GUILayout.FlexibleSpace();
        }

        /// <summary>
        /// Food tab: a scrollable list of foods in priority order, reordered by dragging rows or by
        /// the up and down buttons, each change saved through Plugin.SaveFoodPriorityOrder.
        /// </summary>
        private static void DrawFoodPriorityTab()
        {
            GUILayout.Label("FOOD PRIORITY — DRAG ROWS OR USE ▲▼ (#1 PICKED FIRST)", _sectionHeaderStyle);
            GUILayout.Space(4f);

            // The list is fetched again every event, so its order always reflects the last saved
            // order.
            List<InventoryItem> foods = Plugin.GetOrderedFoodList();

            // The scroll view is drawn in the section box style and takes the remaining height of
            // the window.
            _foodScrollPos = GUILayout.BeginScrollView(
                _foodScrollPos,
                _sectionBoxStyle,
                GUILayout.ExpandHeight(true));

            // An empty list shows a hint instead of rows, and no drag handling runs for it.
            if (foods.Count == 0)
            {
                GUILayout.Space(14f);
                GUILayout.Label("Enter a game world first so food items can be loaded.", _mutedTextStyle);
            }
            else
            {
                // Cleared and refilled only on Repaint, the same scheme as SlotRowRects, so input
                // events hit-test against the previous repaint's rows.
                if (Event.current.type == EventType.Repaint)
                    FoodRowRects.Clear();

                for (int i = 0; i < foods.Count; i++)
                {
                    InventoryItem food = foods[i];
                    // The dragged row is drawn with the highlighted card style to mark what is
                    // moving.
                    GUILayout.BeginHorizontal(i == _draggingFoodIndex ? _foodCardDragStyle : _foodCardStyle);

                    GUILayout.Label("≡", _gripStyle, GUILayout.Width(18f), GUILayout.Height(26f));
                    GUILayout.Label($"#{i + 1}", _badgeStyle, GUILayout.Width(34f), GUILayout.Height(26f));
                    GUILayout.Space(8f);
                    GUILayout.Label(food.name, _rowLabelStyle, GUILayout.Width(190f), GUILayout.Height(26f));
                    GUILayout.Label($"+{food.heal:0} HP  +{food.hunger:0} Food", _foodStatsStyle,
                        GUILayout.ExpandWidth(true), GUILayout.Height(26f));

                    // Disables ▲ on the first row and ▼ on the last so a swap never goes out of
                    // range; GUI.enabled is turned back on before the next row.
                    GUI.enabled = i > 0;
                    if (GUILayout.Button("▲", _chevronBtnStyle, GUILayout.Width(30f), GUILayout.Height(26f)))
                        SwapFoodOrder(foods, i, i - 1);
                    GUILayout.Space(4f);
                    GUI.enabled = i < foods.Count - 1;
                    if (GUILayout.Button("▼", _chevronBtnStyle, GUILayout.Width(30f), GUILayout.Height(26f)))
                        SwapFoodOrder(foods, i, i + 1);
                    // Restored here because GUI.enabled is global state and would otherwise grey
                    // out the next row's grip and labels.
                    GUI.enabled = true;

                    GUILayout.EndHorizontal();

                    // Taken after EndHorizontal so it is the card's full rect, in scroll-view
                    // content coordinates like the mouse position inside the view.
                    Rect rowRect = GUILayoutUtility.GetLastRect();
                    if (Event.current.type == EventType.Repaint)
                        FoodRowRects.Add(rowRect);
                    if (i < foods.Count - 1)
                        GUILayout.Space(4f);
                }

                // Runs inside the scroll view so that the rects and the mouse position share the
                // same coordinates.
                HandleFoodDrag(foods);
            }

            GUILayout.EndScrollView();

            // Auto-scroll while dragging near the visible top/bottom edges
            if (_draggingFoodIndex >= 0 && Event.current.type == EventType.Repaint)
            {
                // After EndScrollView the last rect is the scroll view's visible area in window
                // coordinates.
                Rect clip = GUILayoutUtility.GetLastRect();
                Vector2 mouse = Event.current.mousePosition;
                const float edge = 28f;
                const float scrollStep = 6f;
                // Within 28 px of the top or bottom edge, each repaint scrolls 6 px; the top is
                // clamped at 0, while the downward step is added as is.
                if (mouse.y < clip.y + edge)
                    _foodScrollPos.y = Mathf.Max(0f, _foodScrollPos.y - scrollStep);
                else if (mouse.y > clip.yMax - edge)
                    _foodScrollPos.y += scrollStep;
            }
        }

        /// <summary>
        /// Drag reordering for the food list. MouseDown on a row's left area starts a drag. Each
        /// MouseDrag over another row moves the dragged item to that index and saves. MouseUp ends
        /// the drag. The dragged row follows the pointer one step at a time.
        /// </summary>
        private static void HandleFoodDrag(List<InventoryItem> foods)
        {
            Event evt = Event.current;
            // A count mismatch means the rects are stale or not yet captured, for example before
            // the first repaint or after the food list changed length, so input is ignored until
            // the next repaint.
            if (FoodRowRects.Count != foods.Count)
                return;

            // Only the left mouse button can start a drag.
            if (evt.type == EventType.MouseDown && evt.button == 0)
            {
                for (int i = 0; i < FoodRowRects.Count; i++)
                {
                    Rect row = FoodRowRects[i];
                    // Exclude the ▲▼ chevron buttons so clicking them isn't a drag start
                    Rect dragArea = new Rect(row.x, row.y, Mathf.Max(40f, row.width - 74f), row.height);
                    if (dragArea.Contains(evt.mousePosition))
                    {
                        _draggingFoodIndex = i;
                        // Using the event stops other controls from also acting on this press.
                        evt.Use();
                        break;
                    }
                }
            }
            else if (evt.type == EventType.MouseDrag && _draggingFoodIndex >= 0
                && _draggingFoodIndex < foods.Count)
            {
                // Finds the row whose vertical span holds the pointer; the x position is ignored,
                // so dragging sideways outside a row still reorders.
                for (int i = 0; i < FoodRowRects.Count; i++)
                {
                    if (i == _draggingFoodIndex)
                        continue;
                    Rect row = FoodRowRects[i];
                    if (evt.mousePosition.y >= row.y && evt.mousePosition.y <= row.yMax)
                    {
                        // Remove then insert moves the item instead of swapping it: dragging index
                        // 0 over row 2 turns A, B, C into B, C, A.
                        InventoryItem dragged = foods[_draggingFoodIndex];
                        foods.RemoveAt(_draggingFoodIndex);
                        foods.Insert(i, dragged);
                        _draggingFoodIndex = i;
                        // Saved on every step of the drag, not only when the mouse is released.
                        Plugin.SaveFoodPriorityOrder(foods);
                        evt.Use();
                        break;
                    }
                }
            }
            else if (evt.type == EventType.MouseUp && _draggingFoodIndex >= 0)
            {
                // Also cleared at the top of DrawWindowContents on raw MouseUp, which covers
                // releases this handler never sees.
                _draggingFoodIndex = -1;
                evt.Use();
            }
        }

        /// <summary>
        /// Drag reordering for the slot priorities. It works like HandleFoodDrag, but
        /// SlotPriorities is an array of config entries, so a move is done by shifting values
        /// between entries instead of removing and inserting.
        /// </summary>
        private static void HandleSlotDrag()
        {
            Event evt = Event.current;
            // Stale or missing rects make the handler return early, just as in the food list.
            int n = Plugin.SlotPriorities.Length;
            if (SlotRowRects.Count != n)
                return;

            if (evt.type == EventType.MouseDown && evt.button == 0)
            {
                for (int i = 0; i < SlotRowRects.Count; i++)
                {
                    Rect row = SlotRowRects[i];
                    // Drag grips live on the left of each row (before the ‹ category ›)
                    Rect grip = new Rect(row.x, row.y, 102f, row.height);
                    if (grip.Contains(evt.mousePosition))
                    {
                        _draggingSlotIndex = i;
                        evt.Use();
                        break;
                    }
                }
            }
            else if (evt.type == EventType.MouseDrag && _draggingSlotIndex >= 0 && _draggingSlotIndex < n)
            {
                for (int i = 0; i < SlotRowRects.Count; i++)
                {
                    if (i == _draggingSlotIndex)
                        continue;
                    Rect row = SlotRowRects[i];
                    if (evt.mousePosition.y >= row.y && evt.mousePosition.y <= row.yMax)
                    {
                        // The dragged value is kept before the shift overwrites its entry.
                        HotbarSlotCategory dragged = Plugin.SlotPriorities[_draggingSlotIndex].Value;
                        // Every entry between the source and the target moves one place toward the
                        // source. Dragging index 1 to 4 sets [1]=[2], [2]=[3], [3]=[4], then
                        // [4]=dragged; dragging upward shifts the other way.
                        int step = _draggingSlotIndex < i ? 1 : -1;
                        int k = _draggingSlotIndex;
                        while (k != i)
                        {
                            Plugin.SlotPriorities[k].Value = Plugin.SlotPriorities[k + step].Value;
                            k += step;
                        }
                        // The dragged category lands at the target, and the drag index follows it
                        // so further movement continues from there.
                        Plugin.SlotPriorities[i].Value = dragged;
                        _draggingSlotIndex = i;
                        // Saved once after the whole shift instead of once per entry.
                        Plugin.Instance?.Config.Save();
                        evt.Use();
                        break;
                    }
                }
            }
            else if (evt.type == EventType.MouseUp && _draggingSlotIndex >= 0)
            {
                _draggingSlotIndex = -1;
                evt.Use();
            }
        }

        /// <summary>Swap two food rows and persist the new order.</summary>
        private static void SwapFoodOrder(List<InventoryItem> foods, int indexA, int indexB)
        {
            // Out-of-range indexes are ignored; the ▲▼ buttons already disable the edge cases.
            if (indexA < 0 || indexB < 0 || indexA >= foods.Count || indexB >= foods.Count)
                return;

            InventoryItem tmp = foods[indexA];
            foods[indexA] = foods[indexB];
            foods[indexB] = tmp;
            Plugin.SaveFoodPriorityOrder(foods);
        }

        /// <summary>
        /// One row per *assigned* priority, compacted (None holes collapsed), then padded with
        /// None to the seven hotbar slots so gaps show as empty.
        /// </summary>
        private static void DrawItembarPreview()
        {
            // The preview always shows seven slots, however many priority entries exist.
            const int previewSlots = 7;

            // Non-None categories in priority order, so None entries leave no gap. For example,
            // Sword, None, Bow shows Sword in slot 1, Bow in slot 2, and Free in slots 3 to 7.
            List<HotbarSlotCategory> assigned = new List<HotbarSlotCategory>(previewSlots);
            for (int i = 0; i < Plugin.SlotPriorities.Length; i++)
            {
                HotbarSlotCategory c = Plugin.SlotPriorities[i].Value;
                if (c != HotbarSlotCategory.None)
                    assigned.Add(c);
            }

            GUILayout.BeginHorizontal(_sectionBoxStyle);
            for (int i = 0; i < previewSlots; i++)
            {
                // Slots past the assigned count show None, drawn as "Free".
                HotbarSlotCategory category = i < assigned.Count
                    ? assigned[i]
                    : HotbarSlotCategory.None;

                // Slots take zero minimum width and expand, so the seven cards share the row's
                // width equally.
                Rect box = GUILayoutUtility.GetRect(0f, 50f, GUILayout.ExpandWidth(true));
                GUI.Box(box, GUIContent.none, _slotCardStyle);

                // A thin accent strip along the card's top edge, inset by 2 px.
                if (CategoryBarTextures.TryGetValue(category, out Texture2D barColor))
                {
                    Rect bar = new Rect(box.x + 2f, box.y + 2f, box.width - 4f, 4f);
                    GUI.DrawTexture(bar, barColor);
                }

                Rect numRect = new Rect(box.x + 4f, box.y + 7f, box.width - 8f, 16f);
                GUI.Label(numRect, $"{i + 1}", _slotNumStyle);

                string categoryLabel = category == HotbarSlotCategory.None ? "Free" : category.ToString();
                Rect catRect = new Rect(box.x + 2f, box.y + 23f, box.width - 4f, 22f);
                // The content color is saved and restored because it is global GUI state; Free
                // slots are drawn muted.
                Color prevColor = GUI.contentColor;
                GUI.contentColor = category == HotbarSlotCategory.None ? TextMuted : TextPrimary;
                GUI.Label(catRect, categoryLabel, _slotCatStyle);
                GUI.contentColor = prevColor;

                if (i < previewSlots - 1)
                    GUILayout.Space(4f);
            }
            GUILayout.EndHorizontal();
        }

        /// <summary>
        /// Priority row: ≡ grip (drag) | 'Priority N' | ‹ Category › Value | color bar.
        /// </summary>
        private static void DrawPriorityRow(int index, ConfigEntry<HotbarSlotCategory> entry)
        {
            // The dragged row is highlighted with the food card drag style; other rows have no
            // background.
            GUILayout.BeginHorizontal(
                index == _draggingSlotIndex ? _foodCardDragStyle : GUIStyle.none);

            GUILayout.Label("≡", _gripStyle, GUILayout.Width(16f), GUILayout.Height(25f));
            GUILayout.Label($"Priority {index + 1}", _rowLabelStyle, GUILayout.Width(80f), GUILayout.Height(25f));

            // The left arrow steps the category backward; both the pill and the right arrow step
            // it forward.
            if (GUILayout.Button("<", _chevronBtnStyle, GUILayout.Width(30f), GUILayout.Height(25f)))
                CycleCategory(entry, -1);

            GUILayout.Space(6f);

            // The pill takes the space left between the two arrows, at least 100 px.
            Rect pillRect = GUILayoutUtility.GetRect(100f, 25f, GUILayout.ExpandWidth(true));
            // GUI.Button with an explicit rect is used so the same rect can place the color bar on
            // top of the pill.
            if (GUI.Button(pillRect, entry.Value.ToString(), _pillBtnStyle))
                CycleCategory(entry, 1);

            // A vertical accent bar drawn inside the pill's left edge, inset 4 px horizontally and
            // 5 px from top and bottom.
            if (CategoryBarTextures.TryGetValue(entry.Value, out Texture2D slotColorTex))
            {
                Rect bar = new Rect(pillRect.x + 4f, pillRect.y + 5f, 4f, pillRect.height - 10f);
                GUI.DrawTexture(bar, slotColorTex);
            }

            GUILayout.Space(6f);

            if (GUILayout.Button(">", _chevronBtnStyle, GUILayout.Width(30f), GUILayout.Height(25f)))
                CycleCategory(entry, 1);

            GUILayout.EndHorizontal();
        }

        /// <summary>
        /// Draws a switch and a clickable label, and returns the value flipped when either was
        /// clicked this event, otherwise unchanged. Callers compare the result with the stored
        /// value to decide whether to save.
        /// </summary>
        private static bool DrawPillToggle(bool value, string label)
        {
            GUILayout.BeginHorizontal();
            // A fixed 42x22 rect matching the switch textures.
            Rect switchRect = GUILayoutUtility.GetRect(42f, 22f, GUILayout.Width(42f), GUILayout.Height(22f));
            GUI.DrawTexture(switchRect, value ? _toggleOnTex : _toggleOffTex);

            // The 16 px knob sits 3 px from the left when off and 22 px from the left when on,
            // leaving a 4 px margin at the right of the 42 px track.
            float knobX = value ? switchRect.x + 22f : switchRect.x + 3f;
            GUI.DrawTexture(new Rect(knobX, switchRect.y + 3f, 16f, 16f), _toggleKnobTex);

            GUILayout.Space(10f);
            bool labelClicked = GUILayout.Button(label, _toggleRowTextStyle, GUILayout.ExpandWidth(true), GUILayout.Height(22f));
            GUILayout.EndHorizontal();

            // The switch is only a drawn texture, not a control, so a MouseDown inside its rect
            // counts as the click.
            bool switchClicked = Event.current.type == EventType.MouseDown
                && switchRect.Contains(Event.current.mousePosition);

            // Using the event keeps the click from reaching anything else and makes it count once.
            if (switchClicked)
                Event.current.Use();

            bool clicked = switchClicked || labelClicked;
            // The label, drawn as a button, toggles on release and the switch on press; either one
            // flips the value.
            return clicked ? !value : value;
        }

        /// <summary>
        /// Steps an entry to the next or previous value in Categories, wrapping at both ends, then
        /// saves the config.
        /// </summary>
        private static void CycleCategory(ConfigEntry<HotbarSlotCategory> entry, int delta)
        {
            // A value not found in Categories falls back to index 0.
            int idx = Array.IndexOf(Categories, entry.Value);
            if (idx < 0)
                idx = 0;

            // Adding Length before the modulo keeps the result non-negative: index 0 with delta -1
            // gives Length - 1, the last value.
            int next = (idx + delta + Categories.Length) % Categories.Length;
            entry.Value = Categories[next];
            Plugin.Instance?.Config.Save();
        }

        /// <summary>
        /// Builds every texture and style once. It must run inside a GUI call, since several styles
        /// copy GUI.skin.label, which is only available during GUI events.
        /// </summary>
        private static void EnsureStyles()
        {
            if (_stylesInitialized)
                return;
            // Set before building, so a partial failure is not retried on every frame.
            _stylesInitialized = true;

            // Rounded textures are drawn small and stretched with nine-slice borders. For example,
            // a 24x24 window texture with an 8 px border keeps its corners unscaled at any window
            // size.
            var winBg = MakeRoundedTex(24, 24, 7, BgDarkOak, BorderGold, 2);
            var sectionBg = MakeRoundedTex(20, 20, 5, BgInner, BorderSubtle, 1);
            var rowNormal = MakeRoundedTex(18, 18, 4, BgControl, BorderSubtle, 1);
            var btnNormal = MakeRoundedTex(18, 18, 5, BgControl, BorderSubtle, 1);
            var btnHover = MakeRoundedTex(18, 18, 5, BgControlHover, BorderGold, 1);
            var btnActive = MakeRoundedTex(18, 18, 5, BgControlActive, BorderGold, 1);
            var tabActive = MakeRoundedTex(18, 18, 5, TabActiveFill, BorderGold, 1);
            var closeNormal = MakeRoundedTex(18, 18, 5, BgDarkOak, BorderGold, 1);
            var closeHover = MakeRoundedTex(18, 18, 5, BgControlHover, TextGold, 1);
            var badgeBg = MakeRoundedTex(16, 16, 4, TabActiveFill, BorderGold, 1);
            var emeraldNormal = MakeRoundedTex(18, 18, 5, EmeraldNormal, Hex(78, 198, 130, 255), 1);
            var emeraldHover = MakeRoundedTex(18, 18, 5, EmeraldHover, Hex(109, 223, 156, 255), 1);
            var emeraldActive = MakeRoundedTex(18, 18, 5, EmeraldActive, EmeraldNormal, 1);

            // The divider has partial alpha, so it blends with the background.
            _goldDividerTex = MakeSolidTex(Hex(197, 155, 67, 140));
            _toggleOnTex = MakeRoundedTex(42, 22, 10, EmeraldNormal, Hex(82, 196, 132, 255), 1);
            _toggleOffTex = MakeRoundedTex(42, 22, 10, Hex(45, 38, 32, 255), BorderSubtle, 1);
            _toggleKnobTex = MakeCircleTex(16, TextPrimary);

            // One accent texture per category; a category left out here draws no bar in the
            // preview or on the pill.
            CategoryBarTextures[HotbarSlotCategory.Sword] = MakeSolidTex(Hex(217, 75, 75, 255));
            CategoryBarTextures[HotbarSlotCategory.Bow] = MakeSolidTex(Hex(224, 154, 62, 255));
            CategoryBarTextures[HotbarSlotCategory.Pickaxe] = MakeSolidTex(Hex(74, 163, 223, 255));
            CategoryBarTextures[HotbarSlotCategory.Axe] = MakeSolidTex(Hex(70, 184, 122, 255));
            CategoryBarTextures[HotbarSlotCategory.Food] = MakeSolidTex(Hex(232, 120, 58, 255));
            CategoryBarTextures[HotbarSlotCategory.Shield] = MakeSolidTex(Hex(110, 133, 214, 255));
            CategoryBarTextures[HotbarSlotCategory.Shovel] = MakeSolidTex(Hex(181, 139, 88, 255));
            CategoryBarTextures[HotbarSlotCategory.None] = MakeSolidTex(Hex(74, 68, 62, 255));

            // Border offsets tell GUIStyle how much of each texture edge to keep unstretched; they
            // cover at least the corner radius used for each texture.
            var windowBorder = new RectOffset(8, 8, 8, 8);
            var sectionBorder = new RectOffset(6, 6, 6, 6);

            // Styles built with the plain constructor inherit nothing from the skin, so every
            // visible state they need is set explicitly.
            _windowStyle = new GUIStyle
            {
                normal = { background = winBg, textColor = TextPrimary },
                border = windowBorder,
                padding = new RectOffset(16, 16, 14, 14)
            };

            _sectionBoxStyle = new GUIStyle
            {
                normal = { background = sectionBg },
                border = sectionBorder,
                padding = new RectOffset(10, 10, 8, 8)
            };

            _foodCardStyle = new GUIStyle
            {
                normal = { background = rowNormal },
                border = sectionBorder,
                padding = new RectOffset(8, 8, 5, 5)
            };

            _foodCardDragStyle = new GUIStyle
            {
                normal = { background = tabActive },
                border = sectionBorder,
                padding = new RectOffset(8, 8, 5, 5)
            };

            // Label-based styles copy the skin label to keep its font and defaults, then override
            // size, weight and color.
            _gripStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 14,
                fontStyle = FontStyle.Bold,
                alignment = TextAnchor.MiddleCenter,
                normal = { textColor = TextGold }
            };

            _slotCardStyle = new GUIStyle
            {
                normal = { background = rowNormal },
                border = sectionBorder
            };

            _titleStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 17,
                fontStyle = FontStyle.Bold,
                alignment = TextAnchor.MiddleLeft,
                normal = { textColor = TextGold }
            };

            // The badge is used both for the hotkey in the header and for "#N" in food rows.
            _badgeStyle = new GUIStyle
            {
                fontSize = 11,
                fontStyle = FontStyle.Bold,
                alignment = TextAnchor.MiddleCenter,
                border = new RectOffset(5, 5, 5, 5),
                normal = { background = badgeBg, textColor = TextGold }
            };

            _sectionHeaderStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 11,
                fontStyle = FontStyle.Bold,
                normal = { textColor = TextMuted }
            };

            _mutedTextStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 11,
                alignment = TextAnchor.MiddleCenter,
                normal = { textColor = TextMuted }
            };

            _foodStatsStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 11,
                alignment = TextAnchor.MiddleRight,
                normal = { textColor = TextMuted }
            };

            _rowLabelStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 13,
                fontStyle = FontStyle.Bold,
                alignment = TextAnchor.MiddleLeft,
                normal = { textColor = TextPrimary }
            };

            _slotNumStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 10,
                fontStyle = FontStyle.Bold,
                alignment = TextAnchor.UpperCenter,
                normal = { textColor = TextGold }
            };

            _slotCatStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 11,
                fontStyle = FontStyle.Bold,
                alignment = TextAnchor.MiddleCenter,
                normal = { textColor = TextPrimary }
            };

            _chevronBtnStyle = MakeButtonStyle(btnNormal, btnHover, btnActive, sectionBorder, TextGold, 13, FontStyle.Bold);
            _pillBtnStyle = MakeButtonStyle(btnNormal, btnHover, btnActive, sectionBorder, TextPrimary, 13, FontStyle.Bold);
            _resetBtnStyle = MakeButtonStyle(btnNormal, btnHover, btnActive, sectionBorder, TextPrimary, 13, FontStyle.Bold);
            _closeBtnStyle = MakeButtonStyle(btnNormal, btnHover, btnActive, sectionBorder, TextGold, 13, FontStyle.Bold);
            _primaryBtnStyle = MakeButtonStyle(emeraldNormal, emeraldHover, emeraldActive, sectionBorder, TextPrimary, 13, FontStyle.Bold);
            _dockBtnStyle = MakeButtonStyle(closeNormal, closeHover, btnActive, sectionBorder, TextGold, 13, FontStyle.Bold);
            _tabNormalStyle = MakeButtonStyle(btnNormal, btnHover, btnActive, sectionBorder, TextMuted, 13, FontStyle.Bold);
            // The selected tab uses the same texture for normal and hover, so hovering it does not
            // change its look.
            _tabSelectedStyle = MakeButtonStyle(tabActive, tabActive, btnActive, sectionBorder, TextGold, 13, FontStyle.Bold);

            // The label text turns gold on hover, which makes it look clickable even though it is
            // drawn as a button with label styling.
            _toggleRowTextStyle = new GUIStyle(GUI.skin.label)
            {
                fontSize = 13,
                alignment = TextAnchor.MiddleLeft,
                normal = { textColor = TextPrimary },
                hover = { textColor = TextGold }
            };
        }

        /// <summary>
        /// Builds a centered button style with separate normal, hover and active textures and one
        /// text color in all three states.
        /// </summary>
        private static GUIStyle MakeButtonStyle(
            Texture2D normal,
            Texture2D hover,
            Texture2D active,
            RectOffset border,
            Color textColor,
            int fontSize,
            FontStyle fontStyle)
        {
            return new GUIStyle
            {
                fontSize = fontSize,
                fontStyle = fontStyle,
                alignment = TextAnchor.MiddleCenter,
                border = border,
                normal = { background = normal, textColor = textColor },
                hover = { background = hover, textColor = textColor },
                active = { background = active, textColor = textColor }
            };
        }

        /// <summary>
        /// Converts 0–255 channel bytes to Unity's 0–1 float Color.
        /// </summary>
        private static Color Hex(byte r, byte g, byte b, byte a)
        {
            return new Color(r / 255f, g / 255f, b / 255f, a / 255f);
        }

        /// <summary>
        /// A 2x2 single-color texture with point filtering, so stretching it gives a flat fill with
        /// no blending at the edges.
        /// </summary>
        private static Texture2D MakeSolidTex(Color color)
        {
            // Mipmaps are off because these textures are drawn at screen scale, and clamping
            // avoids wrap artifacts at the edges.
            var tex = new Texture2D(2, 2, TextureFormat.RGBA32, false)
            {
                wrapMode = TextureWrapMode.Clamp,
                filterMode = FilterMode.Point
            };
            // SetPixels needs width × height colors, which is four for 2x2; Apply uploads them to
            // the GPU.
            tex.SetPixels(new[] { color, color, color, color });
            tex.Apply();
            CreatedTextures.Add(tex);
            return tex;
        }

        /// <summary>
        /// Rasterizes a rounded rectangle of the given size and corner radius. Pixels outside the
        /// shape are transparent, pixels within borderWidth inside the edge get the border color,
        /// and the rest get the fill.
        /// </summary>
        private static Texture2D MakeRoundedTex(int width, int height, int radius, Color fill, Color border, int borderWidth)
        {
            var tex = new Texture2D(width, height, TextureFormat.RGBA32, false)
            {
                wrapMode = TextureWrapMode.Clamp,
                filterMode = FilterMode.Bilinear
            };

            Color clear = new Color(0f, 0f, 0f, 0f);

            for (int y = 0; y < height; y++)
            {
                for (int x = 0; x < width; x++)
                {
                    // Sampled at the pixel center. For an 18x18 texture with radius 5, pixel (0,0)
                    // gives about 1.36 and becomes transparent, (9,0) gives -0.5 and becomes
                    // border when width is 1, and (9,1) gives -1.5 and becomes fill.
                    float d = RoundedBoxSignedDistance(x + 0.5f, y + 0.5f, width, height, radius);
                    // The 0.5 threshold lets pixels whose centers are just outside the exact edge
                    // still count as border, so the outline is not thinned.
                    if (d > 0.5f)
                    {
                        tex.SetPixel(x, y, clear);
                    }
                    else if (d > -borderWidth)
                    {
                        tex.SetPixel(x, y, border);
                    }
                    else
                    {
                        tex.SetPixel(x, y, fill);
                    }
                }
            }

            tex.Apply();
            CreatedTextures.Add(tex);
            return tex;
        }

        /// <summary>
        /// A filled circle with transparent corners, used for the toggle knob.
        /// </summary>
        private static Texture2D MakeCircleTex(int size, Color color)
        {
            var tex = new Texture2D(size, size, TextureFormat.RGBA32, false)
            {
                wrapMode = TextureWrapMode.Clamp,
                filterMode = FilterMode.Bilinear
            };

            // The radius is one pixel less than half the size, so a 16 px texture colors pixels
            // whose centers lie within 7 px of (8,8).
            float center = size * 0.5f;
            float radius = center - 1f;
            Color clear = new Color(0f, 0f, 0f, 0f);

            for (int y = 0; y < size; y++)
            {
                for (int x = 0; x < size; x++)
                {
                    float dx = x + 0.5f - center;
                    float dy = y + 0.5f - center;
                    float dist = Mathf.Sqrt(dx * dx + dy * dy);
                    // A hard in-or-out test per pixel; the bilinear filtering softens the edge
                    // when the texture is scaled.
                    tex.SetPixel(x, y, dist <= radius ? color : clear);
                }
            }

            tex.Apply();
            CreatedTextures.Add(tex);
            return tex;
        }

        /// <summary>
        /// Signed distance from point (px, py) to a rounded rectangle filling width × height:
        /// negative inside, zero on the edge, positive outside.
        /// </summary>
        private static float RoundedBoxSignedDistance(float px, float py, float width, float height, float radius)
        {
            float halfW = width * 0.5f;
            float halfH = height * 0.5f;
            // Folds the point into one quadrant and measures it against the inner rectangle left
            // after removing the corner radius; a positive qx or qy means the point lies past that
            // inner edge on that axis.
            float qx = Mathf.Abs(px - halfW) - (halfW - radius);
            float qy = Mathf.Abs(py - halfH) - (halfH - radius);
            // Euclidean distance outside the inner rectangle; in the corner region this is the
            // distance to the corner circle's center.
            float outside = Mathf.Sqrt(Mathf.Max(qx, 0f) * Mathf.Max(qx, 0f) + Mathf.Max(qy, 0f) * Mathf.Max(qy, 0f));
            float inside = Mathf.Min(Mathf.Max(qx, qy), 0f);
            // Subtracting the radius grows the inner rectangle back out to the rounded edge; the
            // inside term keeps interior points negative by their distance to the nearest straight
            // side.
            return outside + inside - radius;
        }
    }
}
