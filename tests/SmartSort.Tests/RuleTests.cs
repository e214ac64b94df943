using System.Linq;
using Xunit;
using static Harness;

public class RuleTests
{
    [Fact]
    public void FoodOrderTakesCustomRanksFirstThenNameTierThenHealPlusHungerThenHeal()
    {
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
        World world = Start("backpack0 Apple 3; backpack1 Bread; backpack2 Pickaxe; backpack3 Steel_Pickaxe; backpack4 Wood_Sword; backpack5 Steel_Sword",
            "[ItembarPriority]; Slot1 = Food; Slot2 = Bow; Slot3 = Pickaxe; Slot4 = Sword; Slot5 = Sword");
        world.Frame("press R");
        Assert.Equal("Bread | Steel Pickaxe | Steel Sword | Wood Sword | - | - | -", world.Row("hotbar"));
    }
}
