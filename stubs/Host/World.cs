// Stand-in for the mod loader's and the engine's part in the game: builds the game world from a
// small text file, creates the plugin on a GameObject as the loader does, then runs one frame per
// input line and tells what changed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using BepInEx;
using BepInEx.Logging;
using UnityEngine;
using UnityEngine.EventSystems;

public class World
{
    public readonly Dictionary<string, InventoryItem> Items = new Dictionary<string, InventoryItem>(StringComparer.OrdinalIgnoreCase);
    public readonly Dictionary<string, InventoryCell> Cells = new Dictionary<string, InventoryCell>(StringComparer.OrdinalIgnoreCase);
    public InventoryUI Ui;
    public GameObject Game;
    public BaseUnityPlugin Plugin;
    private readonly HashSet<KeyCode> _held = new HashSet<KeyCode>();
    private InventoryCell _hovered;
    private string _lastCells, _lastControls;
    private int _logShown, _sentShown;

    /// <summary>
    /// World lines: "item Name key=value ..." defines an item (type, tag, heal, hunger, attack,
    /// resource, armor, tier, rarity, max, craft, recipe=Material:2+Other:1); "cellname Name
    /// [amount]" puts it in a cell (hotbar0-6, backpack0-11, armor0-3); "status hp=N hunger=N";
    /// "recipe Name" lists it in the crafting window; "resource Name tool=Pickaxe tier=N at=x,y,z"
    /// and "mob Name at=x,y,z" put something to hit in the world (the player stands at 0,0,0 and
    /// looks along z from 0,1.6,0); "chest ID at=x,y,z [open] [inuse] Name:amount ..." places a
    /// chest. Underscores in names stand for spaces.
    /// </summary>
    public static World Load(string text, string configPath)
    {
        EngineLoop.Reset();
        ManualLogSource.Lines.Clear();
        ClientSend.Sent.Clear();
        MuckModsShared.KeybindHub.IsOpen = false;
        // ConfigPath can be set only in this stub; in BepInEx it has no public setter, and the
        // loader fixes it to the config folder under the game's BepInEx directory.
        Paths.ConfigPath = configPath;
        var world = new World();
        world.Build();
        foreach (var line in text.Split('\n').Select(l => l.Trim()).Where(l => l.Length > 0 && !l.StartsWith("#")))
        {
            string[] words = line.Split(' ');
            if (words[0] == "item") world.Define(words);
            else if (words[0] == "status") foreach (var pair in Pairs(words)) typeof(PlayerStatus).GetField(pair[0]).SetValue(PlayerStatus.Instance, float.Parse(pair[1], CultureInfo.InvariantCulture));
            else if (words[0] == "recipe") world.Ui.CraftingUi.recipes.Add(world.Item(words[1]));
            else if (words[0] == "resource" || words[0] == "mob") world.AddHitable(words);
            else if (words[0] == "chest") world.AddChest(words);
            else
            {
                InventoryItem item = UnityEngine.Object.Instantiate(world.Items[words[1].Replace('_', ' ')]);
                item.amount = words.Length > 2 ? int.Parse(words[2]) : 1;
                world.Cells[words[0]].currentItem = item;
            }
        }
        Hotbar.Instance.UpdateHotbar();
        world.Ui.CraftingUi.UpdateCraftables();
        world.LoadPlugin();
        return world;
    }

    private void Build()
    {
        Game = new GameObject("Game");
        Ui = Game.AddComponent<InventoryUI>();
        foreach (var type in new[] { typeof(Hotbar), typeof(ItemManager), typeof(ChatBox), typeof(OtherInput), typeof(UseInventory), typeof(BuildManager), typeof(PlayerStatus), typeof(UiSfx), typeof(Map), typeof(ChestManager) })
            AddComponent(Game, type);
        Ui.CraftingUi = Game.AddComponent<CraftingUI>();
        GameObject player = new GameObject("Player");
        // The stub's Collider takes a box size directly; in Unity, Collider is a base class with
        // no size that cannot be added on its own, and a sized box would be a BoxCollider.
        player.AddComponent<Collider>().size = new Vector3(1f, 2f, 1f);
        GameObject cam = Child(player.transform, "Camera");
        cam.AddComponent<Camera>();
        cam.transform.position = new Vector3(0f, 1.6f, 0f);
        player.AddComponent<PlayerMovement>().playerCam = cam.transform;
        Ui.backDrop = Child(Game.transform, "Inventory");
        Ui.backDrop.SetActive(false);
        Ui.hotkeysTransform = Child(Ui.backDrop.transform, "Hotkeys").transform;
        Ui.inventoryParent = Child(Ui.backDrop.transform, "Backpack").transform;
        Transform armor = Child(Ui.backDrop.transform, "Armor").transform;
        Transform hud = Child(Game.transform, "Hud").transform;
        Hotbar.Instance.cells = Enumerable.Range(0, 7).Select(i => AddCell(Ui.hotkeysTransform, "hotbar" + i, 600 + 70 * i, 300)).ToArray();
        Ui.cells = Hotbar.Instance.cells.Concat(Enumerable.Range(0, 12).Select(i => AddCell(Ui.inventoryParent, "backpack" + i, 600 + 70 * (i % 6), 400 + 70 * (i / 6)))).ToList();
        var tags = new[] { InventoryItem.ItemTag.Helmet, InventoryItem.ItemTag.Chestplate, InventoryItem.ItemTag.Pants, InventoryItem.ItemTag.Boots };
        Ui.armorCells = tags.Select((tag, i) => AddCell(armor, "armor" + i, 450, 610 - 70 * i, tag)).ToArray();
        Hotbar.Instance.hudCells = Enumerable.Range(0, 7).Select(i => AddCell(hud, "hud" + i, 700 + 70 * i, 40)).ToArray();
    }

    private InventoryItem Item(string name) => Items[name.Replace('_', ' ')];

    private static IEnumerable<string[]> Pairs(string[] words) => words.Skip(1).Where(w => w.Contains("=")).Select(w => w.Split('='));

    private static Vector3 At(string[] words)
    {
        float[] xyz = Pairs(words).First(p => p[0] == "at")[1].Split(',').Select(v => float.Parse(v, CultureInfo.InvariantCulture)).ToArray();
        return new Vector3(xyz[0], xyz[1], xyz[2]);
    }

    private void AddHitable(string[] words)
    {
        var go = new GameObject(words[1].Replace('_', ' '));
        go.transform.position = At(words);
        go.AddComponent<Collider>().size = new Vector3(2f, 4f, 2f);
        if (words[0] == "mob")
        {
            go.AddComponent<HitableMob>();
            return;
        }
        var resource = go.AddComponent<HitableResource>();
        foreach (var pair in Pairs(words))
        {
            if (pair[0] == "tool") resource.compatibleItem = (InventoryItem.ItemType)Enum.Parse(typeof(InventoryItem.ItemType), pair[1], true);
            if (pair[0] == "tier") resource.minTier = int.Parse(pair[1]);
        }
    }

    private void AddChest(string[] words)
    {
        var go = new GameObject("Chest " + words[1]);
        go.transform.position = At(words);
        Chest chest = go.AddComponent<Chest>();
        chest.id = int.Parse(words[1]);
        chest.cells = new InventoryItem[8];
        chest.chestSize = chest.cells.Length;
        chest.inUse = words.Contains("inuse");
        if (words.Contains("open")) ChestManager.Instance.openChests.Add(chest.id);
        int cell = 0;
        foreach (var stack in words.Skip(2).Where(w => w.Contains(":")).Select(w => w.Split(':')))
        {
            chest.cells[cell] = UnityEngine.Object.Instantiate(Item(stack[0]));
            chest.cells[cell++].amount = int.Parse(stack[1]);
        }
        ChestManager.Instance.chests[chest.id] = chest;
    }

    private static GameObject Child(Transform parent, string name)
    {
        var go = new GameObject(name);
        go.transform.SetParent(parent);
        return go;
    }

    /// <summary>A 60 px cell centred at x, y on the screen (y from the bottom).</summary>
    private InventoryCell AddCell(Transform parent, string name, float x, float y, params InventoryItem.ItemTag[] tags)
    {
        var go = new GameObject(name, typeof(RectTransform));
        go.transform.SetParent(parent);
        go.transform.position = new Vector3(x, y, 0f);
        ((RectTransform)go.transform).sizeDelta = new Vector2(60f, 60f);
        InventoryCell cell = go.AddComponent<InventoryCell>();
        cell.tags = tags;
        return Cells[name] = cell;
    }

    private static object AddComponent(GameObject go, Type type) =>
        typeof(GameObject).GetMethod("AddComponent").MakeGenericMethod(type).Invoke(go, null);

    private void Define(string[] words)
    {
        var item = ScriptableObject.CreateInstance<InventoryItem>();
        item.name = words[1].Replace('_', ' ');
        item.id = Items.Count + 1;
        foreach (var pair in words.Skip(2).Select(w => w.Split('=')))
        {
            string value = pair.Length > 1 ? pair[1] : "true";
            switch (pair[0])
            {
                case "type": item.type = (InventoryItem.ItemType)Enum.Parse(typeof(InventoryItem.ItemType), value, true); break;
                case "tag": item.tag = (InventoryItem.ItemTag)Enum.Parse(typeof(InventoryItem.ItemTag), value, true); break;
                case "heal": item.heal = float.Parse(value, CultureInfo.InvariantCulture); break;
                case "hunger": item.hunger = float.Parse(value, CultureInfo.InvariantCulture); break;
                case "attack": item.attackDamage = int.Parse(value); break;
                case "resource": item.resourceDamage = int.Parse(value); break;
                case "armor": item.armor = int.Parse(value); break;
                case "tier": item.tier = int.Parse(value); break;
                case "rarity": item.rarity = int.Parse(value); break;
                case "max": item.max = int.Parse(value); item.stackable = item.max > 1; break;
                case "craft": item.craftAmount = int.Parse(value); break;
                case "recipe":
                    item.requirements = value.Split('+').Select(r => r.Split(':')).Select(r => new InventoryItem.CraftRequirement { item = Item(r[0]), amount = int.Parse(r[1]) }).ToArray();
                    break;
                default: throw new FormatException("Unknown item field " + pair[0]);
            }
        }
        Items[item.name] = item;
        ItemManager.Instance.allItems[item.id] = item;
    }

    /// <summary>Finds the plugin class in SmartSort.dll beside the host and adds it to a new GameObject.</summary>
    private void LoadPlugin()
    {
        string path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmartSort.dll");
        // Only the first attributed type in this one file is loaded, with no dependency checks.
        // BepInEx's chainloader, by contrast, scans the plugins folder and adds every plugin it
        // finds to a single BepInEx_Manager object, which it keeps across scene loads.
        Type type = Assembly.LoadFrom(path).GetTypes().First(t => t.GetCustomAttributes(typeof(BepInPlugin), false).Length > 0);
        Plugin = (BaseUnityPlugin)AddComponent(new GameObject("BepInEx_Manager"), type);
    }

    /// <summary>
    /// Runs one frame. Actions, separated by ";": press KEY..., hold KEY..., release KEY...,
    /// down CELL, rdown CELL (right button), up CELL, enter CELL, exit CELL, click TEXT (a drawn
    /// control), drag TEXT DY, pickup ITEM [AMOUNT], inventory, chat on|off, hub, scroll DY,
    /// mouse 0|1, wait SECONDS, craft ITEM (from the crafting window).
    /// </summary>
    public void Frame(string line)
    {
        var down = new HashSet<KeyCode>();
        var up = new HashSet<KeyCode>();
        var pointer = new List<Action>();
        var gui = new List<Event>();
        float seconds = 1f / 60f, scroll = 0f;
        foreach (var action in line.Split(';').Select(a => a.Trim()).Where(a => a.Length > 0))
        {
            int space = action.IndexOf(' ');
            string verb = space < 0 ? action : action.Substring(0, space);
            string arg = space < 0 ? "" : action.Substring(space + 1).Trim();
            IEnumerable<KeyCode> keys = arg.Split(' ').Where(k => k.Length > 0).Select(k => (KeyCode)Enum.Parse(typeof(KeyCode), k, true));
            switch (verb)
            {
                case "press": down.UnionWith(keys); break;
                case "hold": _held.UnionWith(keys); break;
                case "release": _held.ExceptWith(keys); up.UnionWith(keys); break;
                case "mouse": down.Add(KeyCode.Mouse0 + int.Parse(arg)); break;
                case "down": pointer.Add(() => PointerDown(Cells[arg], PointerEventData.InputButton.Left)); down.Add(KeyCode.Mouse0); break;
                case "rdown": pointer.Add(() => PointerDown(Cells[arg], PointerEventData.InputButton.Right)); down.Add(KeyCode.Mouse1); break;
                case "up": pointer.Add(() => Hover(Cells[arg])); up.Add(KeyCode.Mouse0); break;
                case "enter": pointer.Add(() => Hover(Cells[arg])); break;
                case "exit": pointer.Add(() => Hover(null)); break;
                case "click": gui.AddRange(Click(arg, 0f)); break;
                case "drag":
                    int cut = arg.LastIndexOf(' ');
                    gui.AddRange(Click(arg.Substring(0, cut), float.Parse(arg.Substring(cut + 1), CultureInfo.InvariantCulture)));
                    break;
                case "pickup":
                    string[] words = arg.Split(' ');
                    InventoryItem item = UnityEngine.Object.Instantiate(Items[words[0].Replace('_', ' ')]);
                    item.amount = words.Length > 1 ? int.Parse(words[1]) : 1;
                    pointer.Add(() => Ui.AddItemToInventory(item));
                    break;
                case "inventory": pointer.Add(() => Ui.ToggleInventory()); break;
                case "craft": pointer.Add(() => Ui.CraftItem(Item(arg))); break;
                case "chat": ChatBox.Instance.typing = arg == "on"; break;
                case "hub": MuckModsShared.KeybindHub.IsOpen = true; break;
                case "scroll": scroll = float.Parse(arg, CultureInfo.InvariantCulture); break;
                case "wait": seconds = float.Parse(arg, CultureInfo.InvariantCulture); break;
                default: throw new FormatException("Unknown action " + verb);
            }
        }
        EngineLoop.BeginFrame(seconds, down, _held, up, scroll);
        pointer.ForEach(a => a());
        EngineLoop.Broadcast("Update");
        OnGui(new Event(EventType.Layout, default));
        foreach (var e in gui)
        {
            OnGui(new Event(EventType.Layout, default));
            OnGui(e);
        }
        OnGui(new Event(EventType.Layout, default));
        OnGui(new Event(EventType.Repaint, default));
    }

    private static void OnGui(Event e)
    {
        // GUI.BeginPass, GUI.Drawn and an Event built from a type and a position belong to this
        // host's engine stub. Unity's GUI keeps no record of drawn controls, and its Event has no
        // such constructor.
        GUI.BeginPass(e);
        EngineLoop.Broadcast("OnGUI");
    }

    private void Hover(InventoryCell cell)
    {
        if (_hovered == cell) return;
        // PointerEventData is built here without arguments; Unity's constructor needs the
        // EventSystem it belongs to.
        if (_hovered != null) _hovered.OnPointerExit(new PointerEventData());
        _hovered = cell;
        if (cell != null) cell.OnPointerEnter(new PointerEventData());
    }

    private void PointerDown(InventoryCell cell, PointerEventData.InputButton button)
    {
        Hover(cell);
        cell.OnPointerDown(new PointerEventData { button = button });
    }

    /// <summary>A press and release on the last drawn control with that text; with dy, a drag by dy on the way.</summary>
    private IEnumerable<Event> Click(string text, float dy)
    {
        DrawnControl control = GUI.Drawn.LastOrDefault(c => c.text == text) ?? throw new ArgumentException("No control drawn with the text " + text);
        Vector2 at = control.rect.center;
        yield return new Event(EventType.MouseDown, at);
        if (dy != 0f) yield return new Event(EventType.MouseDrag, at + new Vector2(0f, dy)) { delta = new Vector2(0f, dy) };
        yield return new Event(EventType.MouseUp, at + new Vector2(0f, dy));
    }

    private static string Show(InventoryItem item) => item == null ? "-" : item.amount > 1 ? $"{item.name} x{item.amount}" : item.name;

    /// <summary>Whether a padlock's outline was drawn over the named cell in the last repaint.</summary>
    public bool PadlockOver(string cellName)
    {
        var rt = (RectTransform)Cells[cellName].transform;
        float left = rt.position.x - rt.sizeDelta.x / 2f, top = Screen.height - rt.position.y - rt.sizeDelta.y / 2f;
        return GUI.Drawn.Any(c => c.kind == "Texture" && c.rect.height == 1f && c.rect.x == left && c.rect.y == top && c.rect.width == rt.sizeDelta.x);
    }

    /// <summary>A row of cells (hotbar, backpack, armor, hud): "-" for empty, "Name xN" for a stack, "[locked]" under a padlock.</summary>
    public string Row(string row) =>
        string.Join(" | ", Cells.Where(c => c.Key.StartsWith(row)).Select(c => (PadlockOver(c.Key) ? "[locked] " : "") + Show(c.Value.currentItem)));

    /// <summary>What changed since the last call: cells, log lines, messages sent, controls drawn.</summary>
    public string Report()
    {
        var lines = new List<string>();
        Ui.CraftingUi.UpdateCraftables();
        string cells = string.Join("\n", new[] { "hotbar", "backpack", "armor", "hud" }.Select(row =>
            $"  {row,-8} " + Row(row))) +
            string.Concat(ChestManager.Instance.chests.Values.Select(c => $"\n  chest {c.id}  " + string.Join(" | ", c.cells.Select(Show)))) +
            $"\n  pointer  {Show(Ui.currentMouseItem)}   active slot {Hotbar.Instance.currentActive}   inventory {(Ui.backDrop.activeSelf ? "open" : "closed")}" +
            $"   paused {Game.GetComponent<OtherInput>().paused}   used [{string.Join(", ", UseInventory.Instance.used)}]" +
            $"\n  hp {PlayerStatus.Instance.hp:0}/{PlayerStatus.Instance.maxHp:0}   hunger {PlayerStatus.Instance.hunger:0}/{PlayerStatus.Instance.maxHunger:0}   craftable [{string.Join(", ", Ui.CraftingUi.craftable)}]";
        if (cells != _lastCells) lines.Add(_lastCells = cells);
        lines.AddRange(ManualLogSource.Lines.Skip(_logShown).Select(l => "  log: " + l));
        _logShown = ManualLogSource.Lines.Count;
        lines.AddRange(ClientSend.Sent.Skip(_sentShown).Select(l => "  sent: " + l));
        _sentShown = ClientSend.Sent.Count;
        string controls = string.Join(" | ", GUI.Drawn.Where(c => c.kind == "Button" || c.kind == "Label").Select(c => c.enabled ? c.text : $"({c.text})"));
        if (controls != _lastControls) lines.Add("  controls: " + ((_lastControls = controls).Length > 0 ? controls : "none"));
        return string.Join("\n", lines);
    }
}
