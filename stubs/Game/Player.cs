// Stand-in for the game's player side: movement and camera, things to hit, the map, chat, pause,
// using, eating and building, health, hunger and armour, sounds and the messages the client sends
// to the game's server (recorded as a server would receive them).
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using UnityEngine;

public class ChatBox : MonoBehaviour
{
    public static ChatBox Instance;
    public bool typing;

    private void Awake() => Instance = this;
}

public class OtherInput : MonoBehaviour
{
    public static bool lockCamera;
    public bool paused;

    private void Update()
    {
        if (Input.GetKeyDown(KeyCode.Escape)) Pause();
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void Pause()
    {
        paused = !paused;
        Cursor.visible = paused;
        Cursor.lockState = paused ? CursorLockMode.None : CursorLockMode.Locked;
    }
}

public class UseInventory : MonoBehaviour
{
    public static UseInventory Instance;
    /// <summary>The names of the items used, in order.</summary>
    public readonly List<string> used = new List<string>();
    private InventoryItem _held, _eating;
    private string _animation;
    private float _animationEnd;

    private void Awake() => Instance = this;

    /// <summary>A newly held item plays the Equip animation and stops any eating; eating ends when its animation does.</summary>
    private void Update()
    {
        if (Hotbar.Instance.currentItem != _held)
        {
            _held = Hotbar.Instance.currentItem;
            _eating = null;
            Play("Equip", 0.25f);
        }
        if (_eating != null && !IsAnimationPlaying("Eat")) FinishEating();
        if (Input.GetMouseButtonDown(0) && !InventoryUI.Instance.backDrop.activeInHierarchy) Use();
    }

    private void Play(string animation, float seconds)
    {
        _animation = animation;
        _animationEnd = Time.time + seconds;
    }

    private bool IsAnimationPlaying(string animation) => _animation == animation && Time.time < _animationEnd;

    /// <summary>Uses the held item; food starts being eaten.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public void Use()
    {
        InventoryItem item = Hotbar.Instance.currentItem;
        if (item == null) return;
        used.Add(item.name);
        if (item.type == InventoryItem.ItemType.Food && _eating == null)
        {
            _eating = item;
            Play("Eat", 1f);
        }
    }

    /// <summary>Eats one of the item: heals, feeds, and takes it from its cell.</summary>
    [MethodImpl(MethodImplOptions.NoInlining)]
    public void FinishEating()
    {
        InventoryItem item = _eating;
        _eating = null;
        PlayerStatus status = PlayerStatus.Instance;
        status.hp = Mathf.Min(status.maxHp, status.hp + item.heal);
        status.hunger = Mathf.Min(status.maxHunger, status.hunger + item.hunger);
        item.amount--;
        foreach (var cell in InventoryUI.Instance.cells)
            if (cell.currentItem == item && item.amount <= 0) cell.currentItem = null;
        InventoryUI.Instance.UpdateAllCells();
        Hotbar.Instance.UpdateHotbar();
    }
}

public class BuildManager : MonoBehaviour
{
    public static BuildManager Instance;

    private void Awake() => Instance = this;

    private void Update()
    {
        if (Input.GetMouseButtonDown(1)) RequestBuildItem();
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void RequestBuildItem()
    {
        InventoryItem item = Hotbar.Instance.currentItem;
        if (item != null) ClientSend.Sent.Add($"RequestBuild {item.id}");
    }
}

public class PlayerStatus : MonoBehaviour
{
    public static PlayerStatus Instance;
    /// <summary>The item id worn in each armour slot, -1 for none.</summary>
    public int[] armor = { -1, -1, -1, -1 };
    public float hp = 100f, maxHp = 100f, hunger = 100f, maxHunger = 100f;

    private void Awake() => Instance = this;

    public bool IsPlayerDead() => hp <= 0f;

    public void UpdateArmor(int armorSlot, int itemId)
    {
        armor[armorSlot] = itemId;
        ClientSend.Sent.Add($"SendArmor {armorSlot} {itemId}");
    }
}

public class UiSfx : MonoBehaviour
{
    public static UiSfx Instance;
    public readonly List<string> played = new List<string>();

    private void Awake() => Instance = this;

    public void PlayArmor() => played.Add("Armor");
    public void PlayClick() => played.Add("Click");
}

public static class ClientSend
{
    /// <summary>Every message sent, in order.</summary>
    public static readonly List<string> Sent = new List<string>();

    public static void DropItem(int itemId, int amount) => Sent.Add($"DropItem {itemId} {amount}");
    public static void ChestUpdate(int chestId, int cellId, int itemId, int amount) => Sent.Add($"ChestUpdate {chestId} {cellId} {itemId} {amount}");
}

public class PlayerMovement : MonoBehaviour
{
    public static PlayerMovement Instance;
    public Transform playerCam;

    private void Awake() => Instance = this;

    public Transform GetPlayerCamTransform() => playerCam;
    public Collider GetPlayerCollider() => GetComponent<Collider>();
}

public static class InputManager
{
    public static KeyCode leftClick = KeyCode.Mouse0;
}

public class Map : MonoBehaviour
{
    public static Map Instance;
    /// <summary>The map is shown.</summary>
    public bool active;

    private void Awake() => Instance = this;
}

/// <summary>Something the player can hit.</summary>
public class Hitable : MonoBehaviour { }

/// <summary>A tree, rock or the like: gathered with its compatible tool of at least minTier.</summary>
public class HitableResource : Hitable
{
    public InventoryItem.ItemType compatibleItem;
    public int minTier;
}

public class HitableMob : Hitable { }

public class HitableActor : Hitable { }
