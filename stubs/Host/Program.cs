// The host console: Host WORLD_FILE [CONFIG_FOLDER] < INPUT, one frame per input line.
using System;
using System.IO;

public static class Program
{
    public static void Main(string[] args)
    {
        World world = World.Load(File.ReadAllText(args[0]), args.Length > 1 ? args[1] : Path.Combine("BepInEx", "config"));
        Console.WriteLine(world.Report());
        string line;
        while ((line = Console.ReadLine()) != null)
        {
            Console.WriteLine("> " + line);
            if (line.Trim().StartsWith("#")) continue;
            world.Frame(line);
            Console.WriteLine(world.Report());
        }
    }
}
