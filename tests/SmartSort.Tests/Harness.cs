using System;
using System.IO;
using System.Linq;
using System.Reflection;
using UnityEngine;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>Loads the plugin into a stand-in world as the loader does, with its own config folder.</summary>
public static class Harness
{
    public const string Items = @"
item Wood_Sword type=Sword attack=5
item Steel_Sword type=Sword attack=12
item Bow type=Bow attack=8
item Pickaxe type=Pickaxe resource=3
item Steel_Pickaxe type=Pickaxe resource=9
item Axe type=Axe resource=5
item Apple type=Food heal=5 hunger=10 max=20
item Red_Mushroom type=Food heal=8 hunger=4 max=20
item Gulpon_Shroom type=Food heal=3 hunger=3 max=20
item Bread type=Food heal=10 hunger=20 max=20
item Wood max=99
item Helmet tag=Helmet armor=4
";

    public static string ConfigFolder;

    public static World Start(string cells, string config = null)
    {
        ConfigFolder = Path.Combine(Path.GetTempPath(), "smartsort-tests", Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(ConfigFolder);
        if (config != null) File.WriteAllText(SavedConfigPath, config.Replace("; ", "\n"));
        // The plugin reads its slot locks once a process; each test is a new game.
        typeof(SmartSort.Plugin).Assembly.GetType("SmartSort.SlotLock").GetField("_loaded", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, false);
        World world = World.Load(Items + cells.Replace("; ", "\n"), ConfigFolder);
        world.Frame("");
        return world;
    }

    public static string SavedConfigPath => Path.Combine(ConfigFolder, "com.smartsort.muck.cfg");
    public static string SavedConfig => File.ReadAllText(SavedConfigPath);

    public static bool Drawn(string text) => GUI.Drawn.Any(c => c.text == text);
    public static string[] DrawnTexts() => GUI.Drawn.Select(c => c.text).ToArray();

    /// <summary>Presses the settings key when the window is closed, or Escape when it is open, until it is as asked.</summary>
    public static void SettingsWindow(this World world, bool open)
    {
        if (Drawn("SMARTSORT") != open) world.Frame(open ? "press F6" : "press Escape");
        Assert.Equal(open, Drawn("SMARTSORT"));
    }
}
