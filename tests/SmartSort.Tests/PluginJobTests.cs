/*
 * Each test starts a fresh game through Harness and checks the plugin's main jobs through what a
 * player sees or sends. These jobs are the sort key and its load-time setup, auto-sort on pickup,
 * the settings window with its saved config, and Escape handling. The tests also cover input held
 * back behind the window, direct swaps and merges between storage cells, Right Shift quick moves,
 * and the drop key.
 */
using System.Linq;
using HarmonyLib;
using Xunit;
using static Harness;

public class PluginJobTests
{
    [Fact]
    public void LoadBindsSettingsAppliesPatchesAndLogs()
    {
        // Setting SortKey to T in the config makes R do nothing and T sort the hotbar. The load
        // log names the key.
        World world = Start("backpack0 Wood_Sword", "[General]; SortKey = T");
        world.Frame("press R");
        Assert.StartsWith("- |", world.Row("hotbar"));
        world.Frame("press T");
        Assert.StartsWith("Wood Sword |", world.Row("hotbar"));
        Assert.Contains("[Info   :SmartSort] SmartSort v1.4.0 loaded. Press T to sort, F6 for settings.", BepInEx.Logging.ManualLogSource.Lines);
        var owners = Harmony.GetPatchInfo(typeof(InventoryUI).GetMethod("AddItemToInventory")).Owners;
        // Every patch on AddItemToInventory belongs to the plugin's Harmony id, and no other owner
        // is found.
        Assert.Equal(new[] { "com.smartsort.muck" }, owners.Distinct());
    }

    [Fact]
    public void SortKeyOrdersTheItembarByPrioritiesButNotWhileAnItemIsHeld()
    {
        // The first "down backpack0" picks up the Wood Sword, and sorting is skipped while it is
        // held. The second "down backpack0" puts it back.
        World world = Start("hotbar0 Wood 40; hotbar1 Pickaxe; backpack0 Wood_Sword; backpack1 Steel_Sword; backpack2 Bow; backpack3 Axe");
        world.Frame("inventory; down backpack0");
        world.Frame("press R");
        Assert.Equal("Wood x40 | Pickaxe | - | - | - | - | -", world.Row("hotbar"));
        world.Frame("down backpack0; inventory");
        world.Frame("press R");
        // The Steel Sword (attack 12) beats the Wood Sword (attack 5). The displaced Wood Sword
        // and Wood x40 move into the backpack.
        Assert.Equal("Steel Sword | Bow | Pickaxe | Axe | - | - | -", world.Row("hotbar"));
        Assert.StartsWith("Wood Sword | Wood x40 | - | - |", world.Row("backpack"));
    }

    [Fact]
    public void PickupSortsTheItembarOnlyWithAutoSortOn()
    {
        World world = Start("hotbar0 Wood 40");
        world.Frame("pickup Steel_Sword");
        // Without AutoSortOnPickup, the sword simply fills the first free hotbar cell.
        Assert.Equal("Wood x40 | Steel Sword | - | - | - | - | -", world.Row("hotbar"));

        world = Start("hotbar0 Wood 40", "[General]; AutoSortOnPickup = true");
        world.Frame("pickup Steel_Sword");
        Assert.Equal("Steel Sword | Wood x40 | - | - | - | - | -", world.Row("hotbar"));
    }

    [Fact]
    public void SettingsWindowStepsPrioritiesReordersFoodsResetsAndSaves()
    {
        World world = Start("hotbar0 Apple 2; hotbar1 Bread");
        world.SettingsWindow(true);
        // Slot7 starts at None, as Reset later confirms. ">" steps it to Sword, and two "<" clicks
        // step past None to Shovel.
        world.Frame("click >");
        Assert.Contains("Slot7 = Sword", SavedConfig);
        world.Frame("click <");
        world.Frame("click <");
        Assert.Contains("Slot7 = Shovel", SavedConfig);

        world.Frame("click Food Priority");
        // The default food order puts the two mushrooms first. Bread (heal 10 + hunger 20 = 30)
        // then comes before Apple (5 + 10 = 15).
        Assert.Equal(new[] { "Gulpon Shroom", "Red Mushroom", "Bread", "Apple" }, DrawnTexts().Where(t => world.Items.ContainsKey(t)));
        world.Frame("click ▲");
        // The ▲ click swaps Apple and Bread, and the new order is saved at once.
        Assert.Equal(new[] { "Gulpon Shroom", "Red Mushroom", "Apple", "Bread" }, DrawnTexts().Where(t => world.Items.ContainsKey(t)));
        Assert.Contains("CustomOrder = Gulpon Shroom,Red Mushroom,Apple,Bread", SavedConfig);

        world.Frame("click Reset");
        // Reset empties CustomOrder and returns Slot7 to None in the saved file.
        Assert.Matches(@"CustomOrder = *\r?\n", SavedConfig);
        Assert.Contains("Slot7 = None", SavedConfig);
        world.Frame("click Itembar Priority");
        world.Frame("click ✕");
        Assert.False(Drawn("SMARTSORT"));
    }

    [Fact]
    public void EscapeClosesTheWindowOrTheKeybindHubInsteadOfPausing()
    {
        World world = Start("");
        world.SettingsWindow(true);
        world.Frame("press Escape");
        Assert.False(Drawn("SMARTSORT"));
        // Escape first closes the open keybind hub without pausing. Only a later Escape, with
        // nothing open, pauses the game.
        world.Frame("hub; press Escape");
        Assert.False(MuckModsShared.KeybindHub.IsOpen);
        Assert.False(world.Game.GetComponent<OtherInput>().paused);
        world.Frame("press Escape");
        Assert.True(world.Game.GetComponent<OtherInput>().paused);
    }

    [Fact]
    public void HotbarUseAndBuildAreHeldBackWhileTheWindowIsOpen()
    {
        World world = Start("hotbar0 Wood 40; hotbar2 Axe");
        world.SettingsWindow(true);
        // While the window is open, the number key, both mouse buttons and the scroll wheel change
        // neither the held slot nor use nor send anything.
        world.Frame("press Alpha3; mouse 0; mouse 1");
        world.Frame("scroll -1");
        Assert.Equal(0, Hotbar.Instance.currentActive);
        Assert.Empty(UseInventory.Instance.used);
        Assert.Empty(ClientSend.Sent);

        world.SettingsWindow(false);
        world.Frame("press Alpha3; mouse 0; mouse 1");
        Assert.Equal(2, Hotbar.Instance.currentActive);
        Assert.Equal(new[] { "Axe" }, UseInventory.Instance.used);
        // Once the window is closed, Alpha3 selects hotbar2. Mouse 0 uses the Axe there, and mouse
        // 1 sends one build request.
        Assert.Equal(new[] { "RequestBuild 6" }, ClientSend.Sent);
    }

    [Fact]
    public void ClickOrReleaseOnAnotherStorageCellSwapsOrPlacesDirectly()
    {
        World world = Start("backpack0 Wood_Sword; backpack1 Steel_Sword; backpack6 Wood 50; backpack7 Wood 60");
        world.Frame("inventory");
        world.Frame("down backpack0");
        // With the Wood Sword held from backpack0, a click on backpack1 swaps the two swords
        // directly and leaves nothing held.
        world.Frame("down backpack1");
        Assert.StartsWith("Steel Sword | Wood Sword | -", world.Row("backpack"));
        Assert.Null(world.Ui.currentMouseItem);

        world.Frame("wait 0.1");
        world.Frame("down backpack1");
        world.Frame("up backpack5");
        Assert.StartsWith("Steel Sword | - | - | - | - | Wood Sword", world.Row("backpack"));
        Assert.Null(world.Ui.currentMouseItem);

        // A click on a matching stack merges what fits and keeps the rest held; its release swaps nothing.
        world.Frame("wait 0.1");
        // Worked case: 50 Wood held from backpack6 plus 60 in backpack7 is 110. Wood stacks to 99,
        // so 11 stays held.
        world.Frame("down backpack6");
        world.Frame("up backpack6");
        world.Frame("down backpack7");
        world.Frame("up backpack7");
        Assert.StartsWith("Steel Sword | - | - | - | - | Wood Sword | - | Wood x99 |", world.Row("backpack"));
        Assert.Equal(11, world.Ui.currentMouseItem.amount);
    }

    [Fact]
    public void RightShiftMovesBackpackToHotbarAndArmourIntoAndOutOfItsSlot()
    {
        World world = Start("hotbar0 Wood 90; backpack0 Wood 20; backpack1 Axe; backpack2 Helmet");
        // With Right Shift held, the 20 Wood fill hotbar0 from 90 to 99 and put the other 11 in
        // hotbar1. The Axe goes to the next free hotbar cell.
        world.Frame("inventory; hold RightShift");
        world.Frame("down backpack0");
        world.Frame("down backpack1");
        Assert.Equal("Wood x99 | Wood x11 | Axe | - | - | - | -", world.Row("hotbar"));
        // A Helmet goes to its armour slot, and PlayerStatus.armor[0] takes its id. A Right Shift
        // click on armor0 sends it back to the first free backpack cell and sets armor[0] to -1.
        world.Frame("down backpack2");
        Assert.Equal("Helmet | - | - | -", world.Row("armor"));
        Assert.Equal(world.Items["Helmet"].id, PlayerStatus.Instance.armor[0]);
        world.Frame("down armor0");
        Assert.Equal("Helmet | - | - | - | - | - | - | - | - | - | - | -", world.Row("backpack"));
        Assert.Equal(-1, PlayerStatus.Instance.armor[0]);
    }

    [Fact]
    public void DropKeyDropsOneOrWithCtrlTheStack()
    {
        World world = Start("hotbar0 Apple 5");
        world.Frame("press Q");
        Assert.Equal("Apple x4", world.Row("hotbar").Split('|')[0].Trim());
        // With Left Control held, Q drops the whole remaining stack of 4 instead of one.
        world.Frame("hold LeftControl; press Q");
        Assert.StartsWith("- |", world.Row("hotbar"));
        Assert.Equal(new[] { "DropItem 7 1", "DropItem 7 4" }, ClientSend.Sent);
    }
}
