// Stand-in for the game's player side: chat, pause, using and building, armour, sounds and the
// messages the client sends to the game's server (recorded as a server would receive them).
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

    private void Awake() => Instance = this;

    private void Update()
    {
        if (Input.GetMouseButtonDown(0) && !InventoryUI.Instance.backDrop.activeInHierarchy) Use();
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public void Use()
    {
        InventoryItem item = Hotbar.Instance.currentItem;
        if (item != null) used.Add(item.name);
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

    private void Awake() => Instance = this;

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
}

public static class ClientSend
{
    /// <summary>Every message sent, in order.</summary>
    public static readonly List<string> Sent = new List<string>();

    public static void DropItem(int itemId, int amount) => Sent.Add($"DropItem {itemId} {amount}");
}
