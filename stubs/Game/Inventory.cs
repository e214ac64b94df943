// Stand-in for the game's inventory: items, cells, the inventory window and the hotbar, doing
// the plain game thing. Methods that the plugin patches keep their parameter names and are not
// inlined.
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using UnityEngine;
using UnityEngine.EventSystems;

public class InventoryItem : ScriptableObject
{
    public enum ItemType { Item, Sword, Bow, Pickaxe, Axe, Food, Shield, Shovel, Saw }
    public enum ItemTag { None, Food, Helmet, Chestplate, Pants, Boots }

    public int id;
    public int amount = 1;
    public int max = 1;
    public bool stackable;
    public ItemType type;
    public ItemTag tag;
    public int tier;
    public int rarity;
    public float heal;
    public float hunger;
    public int attackDamage;
    public int resourceDamage;
    public int armor;
    /// <summary>What crafting one takes; the first requirement is the item's material.</summary>
    public CraftRequirement[] requirements = new CraftRequirement[0];
    public int craftAmount = 1;

    public class CraftRequirement
    {
        public InventoryItem item;
        public int amount;
    }

    /// <summary>The same kind of item.</summary>
    public bool Compare(InventoryItem other) => other != null && other.id == id;

    public bool IsArmour() => tag == ItemTag.Helmet || tag == ItemTag.Chestplate || tag == ItemTag.Pants || tag == ItemTag.Boots;

    /// <summary>Becomes a stack of amount of the given item.</summary>
    public void Copy(InventoryItem item, int amount)
    {
        name = item.name;
        id = item.id;
        max = item.max;
        stackable = item.stackable;
        type = item.type;
        tag = item.tag;
        tier = item.tier;
        rarity = item.rarity;
        heal = item.heal;
        hunger = item.hunger;
        attackDamage = item.attackDamage;
        resourceDamage = item.resourceDamage;
        armor = item.armor;
        requirements = item.requirements;
        craftAmount = item.craftAmount;
        this.amount = amount;
    }
}

public class InventoryCell : MonoBehaviour
{
    public enum CellType { Storage, Chest }

    public CellType cellType = CellType.Storage;
    public InventoryItem currentItem;
    /// <summary>Item tags the cell takes; empty takes any.</summary>
    public InventoryItem.ItemTag[] tags = new InventoryItem.ItemTag[0];
    private bool ready = true;

    /// <summary>Redraws the cell's icon and amount; the host prints cells itself.</summary>
    public void UpdateCell() { }

    private void GetReady() => ready = true;

    private bool IsItemCompatibleWithCell(InventoryItem item)
    {
        if (tags.Length == 0) return true;
        foreach (var t in tags)
            if (t == item.tag) return true;
        return false;
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void OnPointerEnter(PointerEventData eventData) { }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void OnPointerExit(PointerEventData eventData) { }

    /// <summary>Left: shift-click, pick up, or place what the pointer holds. Right: pick up half.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public void OnPointerDown(PointerEventData eventData)
    {
        if (!ready) return;
        InventoryUI ui = InventoryUI.Instance;
        if (eventData.button == PointerEventData.InputButton.Left)
        {
            if (currentItem != null && (Input.GetKey(KeyCode.LeftShift) || Input.GetKey(KeyCode.RightShift)))
            {
                ShiftClick();
                return;
            }
            if (ui.HoldingItem()) ui.PlaceItem(this);
            else if (currentItem != null) ui.currentMouseItem = PickupItem();
        }
        else if (eventData.button == PointerEventData.InputButton.Right && !ui.HoldingItem() && currentItem != null)
        {
            int half = (currentItem.amount + 1) / 2;
            if (half == currentItem.amount) ui.currentMouseItem = PickupItem();
            else
            {
                InventoryItem part = Object.Instantiate(currentItem);
                part.amount = half;
                currentItem.amount -= half;
                ui.currentMouseItem = part;
            }
        }
        UpdateCell();
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public InventoryItem PickupItem()
    {
        InventoryItem item = currentItem;
        currentItem = null;
        UpdateCell();
        return item;
    }

    /// <summary>Moves the item into the player's inventory.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public bool ShiftClick()
    {
        if (currentItem == null) return false;
        InventoryItem item = currentItem;
        currentItem = null;
        int left = InventoryUI.Instance.AddItemToInventory(item);
        if (left > 0) currentItem = item;
        UpdateCell();
        return left == 0;
    }
}

public class InventoryUI : MonoBehaviour
{
    public static InventoryUI Instance;

    public List<InventoryCell> cells = new List<InventoryCell>();
    public InventoryCell[] armorCells = new InventoryCell[0];
    public Transform hotkeysTransform;
    public Transform inventoryParent;
    public GameObject backDrop;
    public InventoryItem currentMouseItem;
    public CraftingUI CraftingUi;

    private void Awake() => Instance = this;

    /// <summary>The player's cells hold every requirement.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public bool IsCraftable(InventoryItem item)
    {
        foreach (var req in item.requirements)
        {
            int have = 0;
            foreach (var cell in cells)
                if (cell.currentItem != null && cell.currentItem.id == req.item.id) have += cell.currentItem.amount;
            if (have < req.amount) return false;
        }
        return true;
    }

    /// <summary>Takes the requirements from the player's cells and adds the crafted stack.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public void CraftItem(InventoryItem item)
    {
        if (!IsCraftable(item)) return;
        foreach (var req in item.requirements)
        {
            int needed = req.amount;
            foreach (var cell in cells)
            {
                if (needed == 0 || cell.currentItem == null || cell.currentItem.id != req.item.id) continue;
                int take = Mathf.Min(needed, cell.currentItem.amount);
                cell.currentItem.amount -= take;
                needed -= take;
                if (cell.currentItem.amount == 0) cell.currentItem = null;
            }
        }
        InventoryItem crafted = ScriptableObject.CreateInstance<InventoryItem>();
        crafted.Copy(item, item.craftAmount);
        int left = AddItemToInventory(crafted);
        if (left > 0) ClientSend.DropItem(item.id, left);
        CraftingUi?.UpdateCraftables();
    }

    public bool HoldingItem() => currentMouseItem != null;

    public void UpdateAllCells()
    {
        foreach (var cell in cells) cell.UpdateCell();
        foreach (var cell in armorCells) cell.UpdateCell();
    }

    /// <summary>Shows the item on the pointer; the host prints it itself.</summary>
    private void UpdateMouseSprite() { }

    /// <summary>Opens or closes the inventory window; the cursor is free while it is open.</summary>
    public void ToggleInventory()
    {
        backDrop.SetActive(!backDrop.activeSelf);
        Cursor.visible = backDrop.activeSelf;
        Cursor.lockState = backDrop.activeSelf ? CursorLockMode.None : CursorLockMode.Locked;
    }

    /// <summary>Places the held item in the cell: into an empty cell, onto its stack, or swapped with what it holds.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public void PlaceItem(InventoryCell cell)
    {
        InventoryItem held = currentMouseItem;
        if (cell.tags.Length > 0 && System.Array.IndexOf(cell.tags, held.tag) < 0) return;
        if (cell.currentItem == null)
        {
            cell.currentItem = held;
            currentMouseItem = null;
        }
        else if (held.Compare(cell.currentItem) && held.stackable)
        {
            int move = Mathf.Min(cell.currentItem.max - cell.currentItem.amount, held.amount);
            cell.currentItem.amount += move;
            held.amount -= move;
            if (held.amount <= 0)
            {
                Destroy(held);
                currentMouseItem = null;
            }
        }
        else
        {
            currentMouseItem = cell.currentItem;
            cell.currentItem = held;
        }
        UpdateMouseSprite();
        cell.UpdateCell();
        if (Hotbar.Instance != null) Hotbar.Instance.UpdateHotbar();
    }

    /// <summary>Fills matching stacks, then the first free cell; returns how many didn't fit.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public int AddItemToInventory(InventoryItem item)
    {
        foreach (var cell in cells)
        {
            if (!item.stackable || item.amount <= 0) break;
            if (cell.currentItem == null || !cell.currentItem.Compare(item)) continue;
            int move = Mathf.Min(cell.currentItem.max - cell.currentItem.amount, item.amount);
            cell.currentItem.amount += move;
            item.amount -= move;
        }
        int left = item.amount;
        if (left > 0)
        {
            foreach (var cell in cells)
            {
                if (cell.currentItem != null) continue;
                cell.currentItem = item;
                left = 0;
                break;
            }
        }
        UpdateAllCells();
        if (Hotbar.Instance != null) Hotbar.Instance.UpdateHotbar();
        return left;
    }
}

public class Hotbar : MonoBehaviour
{
    public static Hotbar Instance;

    /// <summary>The inventory cells that back the hotbar, and the cells that show it on the HUD.</summary>
    public InventoryCell[] cells = new InventoryCell[0];
    public InventoryCell[] hudCells = new InventoryCell[0];
    public int currentActive;
    public InventoryItem currentItem;

    private void Awake() => Instance = this;

    /// <summary>Number keys and the scroll wheel choose the active slot.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    private void Update()
    {
        for (int i = 0; i < cells.Length && i < 9; i++)
            if (Input.GetKeyDown(KeyCode.Alpha1 + i)) currentActive = i;
        if (Input.mouseScrollDelta.y != 0f && cells.Length > 0)
            currentActive = (currentActive + (Input.mouseScrollDelta.y < 0f ? 1 : cells.Length - 1)) % cells.Length;
        UpdateHotbar();
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void UpdateHotbar()
    {
        for (int i = 0; i < hudCells.Length && i < cells.Length; i++) hudCells[i].currentItem = cells[i].currentItem;
        currentItem = cells.Length > 0 ? cells[currentActive].currentItem : null;
    }
}

public class ItemManager : MonoBehaviour
{
    public static ItemManager Instance;
    public Dictionary<int, InventoryItem> allItems = new Dictionary<int, InventoryItem>();

    private void Awake() => Instance = this;
}

/// <summary>The crafting window: which of its recipes can be made now.</summary>
public class CraftingUI : MonoBehaviour
{
    public List<InventoryItem> recipes = new List<InventoryItem>();
    public List<string> craftable = new List<string>();

    public void UpdateCraftables()
    {
        craftable.Clear();
        foreach (var recipe in recipes)
            if (InventoryUI.Instance.IsCraftable(recipe)) craftable.Add(recipe.name);
    }
}

public class Chest : MonoBehaviour
{
    public int id;
    public InventoryItem[] cells = new InventoryItem[0];
    public int chestSize;
    /// <summary>Another player has it open.</summary>
    public bool inUse;
}

public class ChestManager : MonoBehaviour
{
    public static ChestManager Instance;
    public Dictionary<int, Chest> chests = new Dictionary<int, Chest>();
    /// <summary>The chests this player has open.</summary>
    public HashSet<int> openChests = new HashSet<int>();

    private void Awake() => Instance = this;

    public bool IsChestOpen(int chestId) => openChests.Contains(chestId);
}
