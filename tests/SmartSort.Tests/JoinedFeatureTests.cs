using System.Linq;
using Xunit;
using static Harness;

public class JoinedFeatureTests
{
    /// <summary>
    /// These lines go ahead of each test's cells in the same text. The four Wolf pieces form the
    /// set that AFullWolfskinSetIsKept expects to stay worn. The Steel pieces outrank their Wolf
    /// counterparts on armor: a helmet gives 6 against 2 and boots give 5 against 1.
    /// </summary>
    private const string Armour = @"
item Wolfskin max=99
item Wolf_Helmet tag=Helmet armor=2 recipe=Wolfskin:3
item Wolf_Chestplate tag=Chestplate armor=3 recipe=Wolfskin:5
item Wolf_Pants tag=Pants armor=2 recipe=Wolfskin:4
item Wolf_Boots tag=Boots armor=1 recipe=Wolfskin:2
item Steel_Helmet tag=Helmet armor=6
item Steel_Boots tag=Boots armor=5
";

    [Fact]
    public void LockKeyOverAHoveredCellLocksAndSavesItThenUnlocksIt()
    {
        World world = Start("backpack2 Wood 5");
        world.Frame("inventory; enter backpack2; press L");
        // Backpack cells are saved after the seven hotbar cells, so backpack2 is saved as c9 (7 +
        // 2).
        Assert.Contains("LockedSlots = c9", SavedConfig);
        Assert.True(world.PadlockOver("backpack2"));
        Assert.Contains("Slot locked", DrawnTexts());
        world.Frame("press L");
        // Unlocking the only locked cell leaves the key in the file with an empty value instead of
        // removing it.
        Assert.Matches(@"LockedSlots = *\r?\n", SavedConfig);
        Assert.False(world.PadlockOver("backpack2"));
    }

    [Fact]
    public void LockedHotbarCellsShowTheirPadlockOnTheHudWhileTheInventoryIsClosed()
    {
        // The saved list "c3, c1,,a0" has spaces, an empty entry and an armour cell, and all three
        // named cells still get a padlock. hud1 and hud3 mirror hotbar1 and hotbar3 while the
        // inventory is closed.
        World world = Start("hotbar1 Wood 5", "[SlotLock]; LockedSlots = c3, c1,,a0");
        Assert.True(world.PadlockOver("hud1"));
        Assert.True(world.PadlockOver("hud3"));
        Assert.False(world.PadlockOver("hud2"));
        world.Frame("inventory");
        Assert.True(world.PadlockOver("hotbar1"));
        Assert.True(world.PadlockOver("hotbar3"));
        Assert.True(world.PadlockOver("armor0"));
    }

    [Fact]
    public void QuickEatEatsTheBestHotbarFoodThenReturnsToTheSlotHeldBefore()
    {
        // With hp 40 and hunger 30, H selects Bread in hotbar4 over Apple. Bread is used once,
        // after two 0.3-second waits. Bread's heal of 10 lifts hp from 40 to 50, and its stack
        // drops from 2 to 1. After a further 1.1 seconds, the held slot returns to 0.
        World world = Start("status hp=40 hunger=30; hotbar0 Wood_Sword; hotbar2 Apple 3; hotbar4 Bread 2");
        world.Frame("press H");
        Assert.Equal(4, Hotbar.Instance.currentActive);
        world.Frame("wait 0.3");
        world.Frame("wait 0.3");
        Assert.Equal(new[] { "Bread" }, UseInventory.Instance.used);
        world.Frame("wait 1.1");
        Assert.Equal(0, Hotbar.Instance.currentActive);
        Assert.Equal("Wood Sword | - | Apple x3 | - | Bread | - | -", world.Row("hotbar"));
        Assert.Equal(50f, PlayerStatus.Instance.hp);
    }

    [Fact]
    public void QuickEatSaysSoWhenFullOrWithoutFood()
    {
        World world = Start("hotbar2 Apple 3");
        world.Frame("press H");
        Assert.Contains("Health & hunger are full", DrawnTexts());
        // Food only in the backpack does not count, and the held slot stays at 0 when nothing is
        // eaten.
        world = Start("status hp=10; hotbar0 Wood_Sword; backpack0 Apple 3");
        world.Frame("press H");
        Assert.Contains("No food on hotbar", DrawnTexts());
        Assert.Equal(0, Hotbar.Instance.currentActive);
    }

    [Fact]
    public void ArmourPickupPutsOnTheBestArmourAMomentLaterSparingLockedCells()
    {
        // c7 locks backpack0, so the Steel Helmet there is not equipped even though it beats the
        // Wolf Helmet. Both pickups go unworn at first; after 0.2 seconds the Wolf Helmet fills
        // the empty armor0. The Steel Boots (armor 5) replace the Wolf Boots (armor 1), which land
        // in hotbar0, and armour slot 3 is sent to the server.
        World world = Start(Armour + "backpack0 Steel_Helmet; armor3 Wolf_Boots", "[SlotLock]; LockedSlots = c7");
        world.Frame("pickup Steel_Boots");
        world.Frame("pickup Wolf_Helmet");
        Assert.Equal("- | - | - | Wolf Boots", world.Row("armor"));
        world.Frame("wait 0.2");
        Assert.Equal("Wolf Helmet | - | - | Steel Boots", world.Row("armor"));
        Assert.Contains("Equipped Wolf Helmet, Steel Boots", DrawnTexts());
        Assert.Contains($"SendArmor 3 {world.Items["Steel Boots"].id}", ClientSend.Sent);
        Assert.StartsWith("Wolf Boots | - | -", world.Row("hotbar"));
        Assert.StartsWith("Steel Helmet | -", world.Row("backpack"));
    }

    [Fact]
    public void AFullWolfskinSetIsKept()
    {
        // The Steel Helmet's 6 armour would beat the Wolf Helmet's 2, yet a worn full Wolf set
        // stays as it is.
        World world = Start(Armour + "armor0 Wolf_Helmet; armor1 Wolf_Chestplate; armor2 Wolf_Pants; armor3 Wolf_Boots");
        world.Frame("pickup Steel_Helmet");
        world.Frame("wait 0.2");
        Assert.Equal("Wolf Helmet | Wolf Chestplate | Wolf Pants | Wolf Boots", world.Row("armor"));
    }

    [Fact]
    public void HoldingAttackOnAResourceSelectsTheBestToolThenSwitchesBackAfterTheDelay()
    {
        // Alpha7 selects hotbar6, the Axe. The rock needs a Pickaxe of tier 1 at least, so holding
        // attack picks the Iron Pickaxe in hotbar5. The released tool is still held after 1 second
        // and is switched back to the Axe by 1.6 seconds.
        World world = Start("item Stone_Pickaxe type=Pickaxe resource=20; item Iron_Pickaxe type=Pickaxe resource=9 tier=1; resource Rock tool=Pickaxe tier=1 at=0,1,3; " +
            "hotbar0 Wood_Sword; hotbar1 Stone_Pickaxe; hotbar3 Pickaxe; hotbar5 Iron_Pickaxe; hotbar6 Axe");
        world.Frame("press Alpha7");
        world.Frame("hold Mouse0; wait 0.2");
        Assert.Equal(5, Hotbar.Instance.currentActive);
        world.Frame("release Mouse0; wait 1");
        Assert.Equal(5, Hotbar.Instance.currentActive);
        world.Frame("wait 0.6");
        Assert.Equal(6, Hotbar.Instance.currentActive);
        // A held pickaxe below the rock's tier gives way to one that meets it, even with less damage.
        world.Frame("press Alpha2");
        world.Frame("hold Mouse0; wait 0.2");
        Assert.Equal(5, Hotbar.Instance.currentActive);
    }

    [Fact]
    public void CraftingTakesThePlayersStockThenTheNearestClosedChestsWithinReach()
    {
        // Torch needs 50 Wood. The 20 held are taken first, which leaves 30 to find in chests.
        // Chest 2, at distance 4, gives all 15 of its Wood across two cells. Chest 1, at distance
        // 8, gives 15 of its 30. Chest 3 (distance 20), chest 4 (open) and chest 5 (in use) are
        // left untouched.
        World world = Start("item Torch max=50 recipe=Wood:50 craft=2; recipe Torch; hotbar0 Wood 20; " +
            "chest 1 at=8,0,0 Wood:30; chest 2 at=4,0,0 Wood:5 Wood:10; chest 3 at=20,0,0 Wood:99; chest 4 at=2,0,0 open Wood:99; chest 5 at=3,0,0 inuse Wood:99");
        Assert.True(world.Ui.IsCraftable(world.Items["Torch"]));
        world.Frame("craft Torch");
        Assert.Equal("Torch x2 | - | - | - | - | - | -", world.Row("hotbar"));
        Assert.Equal(new[] { 0, 15, 99, 99, 99 }, new[] { 2, 1, 3, 4, 5 }.Select(id => ChestManager.Instance.chests[id].cells.Where(i => i != null).Sum(i => i.amount)));
        // Chest 2's two cells are sent as emptied (-1 0), and chest 1's first cell is sent with
        // the Wood id and its new amount of 15.
        Assert.Equal(new[] { "ChestUpdate 2 0 -1 0", "ChestUpdate 2 1 -1 0", $"ChestUpdate 1 0 {world.Items["Wood"].id} 15" }, ClientSend.Sent);
        // Chest 1's 15 Wood is under the 50 needed. The test expects chest 3's 99 Wood not to
        // count, so that chest lies outside crafting reach.
        Assert.False(world.Ui.IsCraftable(world.Items["Torch"]));
    }
}
