/*
 * Each test starts a fresh game and checks one of the plugin's ranking rules: the food order,
 * best-per-category itembar sorting, quick-eat choice by need, and tool switching being held off
 * while a window is open. Food and itembar order is read from the settings window's drawn texts or
 * the hotbar row, and quick-eat and tool choice from the held hotbar slot.
 */
using System.Linq;
using Xunit;
using static Harness;

public class RuleTests
{
    [Fact]
    public void FoodOrderTakesCustomRanksFirstThenNameTierThenHealPlusHungerThenHeal()
    {
        // Custom names match whatever their case, and the blank entry and the repeated APPLE are
        // dropped, so Apple then Red Mushroom lead. Gulpon Shroom follows by name tier. Cake and
        // Bread tie at 30 on heal plus hunger, and Cake's heal of 12 beats Bread's 10.
        World world = Start("item Cake type=Food heal=12 hunger=18", "[FoodPriority]; CustomOrder = apple, ,Red Mushroom,APPLE");
        world.SettingsWindow(true);
        world.Frame("click Food Priority");
        Assert.Equal(new[] { "Apple", "Red Mushroom", "Gulpon Shroom", "Cake", "Bread" }, DrawnTexts().Where(t => world.Items.ContainsKey(t)));
        world.Frame("click Itembar Priority");
        world.SettingsWindow(false);
    }

    [Fact]
    public void SortTakesTheBestItemPerCategoryAndCompactsMissingOnes()
    {
        // Slot1 Food takes Bread (30 against Apple's 15). Slot2 Bow finds no bow and is closed up.
        // The two Sword slots take Steel Sword and then Wood Sword.
        World world = Start("backpack0 Apple 3; backpack1 Bread; backpack2 Pickaxe; backpack3 Steel_Pickaxe; backpack4 Wood_Sword; backpack5 Steel_Sword",
            "[ItembarPriority]; Slot1 = Food; Slot2 = Bow; Slot3 = Pickaxe; Slot4 = Sword; Slot5 = Sword");
        world.Frame("press R");
        Assert.Equal("Bread | Steel Pickaxe | Steel Sword | Wood Sword | - | - | -", world.Row("hotbar"));
    }

    [Fact]
    public void QuickEatPicksForTheNeedHealFirstBelowAQuarterLessThanHalfHealthAndTiesByFoodOrder()
    {
        const string foods = "item Meat type=Food heal=15; hotbar1 Bread; hotbar2 Meat; ";
        // At hp 20 the heal of Meat (15) beats Bread (10), which puts it in slot 2. At hp 60 with
        // hunger 20, Bread in slot 1 wins. Apple and Plum tie on stats, and the custom order picks
        // Plum.
        World world = Start(foods + "status hp=20 hunger=90");
        world.Frame("press H");
        Assert.Equal(2, Hotbar.Instance.currentActive);
        world = Start(foods + "status hp=60 hunger=20");
        world.Frame("press H");
        Assert.Equal(1, Hotbar.Instance.currentActive);
        world = Start("item Plum type=Food heal=5 hunger=10; hotbar1 Apple; hotbar3 Plum; status hp=50 hunger=50", "[FoodPriority]; CustomOrder = Plum");
        world.Frame("press H");
        Assert.Equal(3, Hotbar.Instance.currentActive);
    }

    [Fact]
    public void NoToolSwitchWhileTheInventoryOrTheSettingsWindowIsOpen()
    {
        World world = Start("resource Rock tool=Pickaxe at=0,1,3; hotbar0 Wood_Sword; hotbar3 Pickaxe");
        world.Frame("inventory; hold Mouse0; wait 0.2");
        Assert.Equal(0, Hotbar.Instance.currentActive);
        world.Frame("press F6");
        world.Frame("inventory; wait 0.2");
        Assert.Equal(0, Hotbar.Instance.currentActive);
        world.Frame("press Escape");
        world.Frame("wait 0.2");
        Assert.Equal(3, Hotbar.Instance.currentActive);
    }
}
