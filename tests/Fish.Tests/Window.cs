using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using Fish.UI;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Input;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Fish.Tests;

/// <summary>
/// The one Game1 of the test run, in a real window under Xvfb: input comes from xdotool (keys,
/// typing, button presses) and Mouse.SetPosition, as a user's would, and each Frame() takes in the
/// window's events and then steps the game once.
/// </summary>
internal static class Window
{
    public static readonly Game1 Game;

    static Window()
    {
        Game = new Game1();
        Game.RunOneFrame();
        // Without a window manager the window takes the keyboard only once it is shown and asked to.
        string window = Xdo($"search --pid {Environment.ProcessId}").Trim();
        for (int i = 0; i < 100 && Xdo("getwindowfocus").Trim() != window; i++)
        {
            Frame();
            Xdo($"windowmap {window} windowfocus {window}");
        }
        Frame();
    }

    public static List<Creature> Creatures => Static<List<Creature>>(typeof(Game1), "creatures");

    public static EditorMenu Editor => EditorMenu.Instance;

    public static void Frame(int count = 1)
    {
        for (int i = 0; i < count; i++)
        {
            Thread.Sleep(30);
            object platform = typeof(Game).GetField("Platform", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Game);
            platform.GetType().GetMethod("SdlRunLoop", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(platform, null);
            Game.RunOneFrame();
        }
    }

    public static string Xdo(string args)
    {
        ProcessStartInfo start = new ProcessStartInfo("xdotool", args) { RedirectStandardOutput = true };
        using Process process = Process.Start(start);
        string output = process.StandardOutput.ReadToEnd();
        process.WaitForExit();
        return output;
    }

    /// <summary>Holds each key down for a frame, as a user's key press lasts longer than one.</summary>
    public static void Key(string keys)
    {
        foreach (string key in keys.Split(' '))
        {
            Xdo($"keydown {key}");
            Frame();
            Xdo($"keyup {key}");
            Frame();
        }
    }

    public static void Type(string text)
    {
        Xdo($"type {text}");
        Frame(2);
    }

    public static void Press(Vector2 at)
    {
        Mouse.SetPosition((int)at.X, (int)at.Y);
        Xdo("mousedown 1");
        Frame();
    }

    public static void Release()
    {
        Xdo("mouseup 1");
        Frame();
    }

    public static void Click(Vector2 at)
    {
        Press(at);
        Release();
    }

    /// <summary>Clicks the middle of one of the editor's controls, named as in EditorMenu.</summary>
    public static void Click(string control)
    {
        UIElement element = Field<UIElement>(Editor, control);
        Click(element.TopLeft + element.Scale / 2);
    }

    public static T Field<T>(object owner, string name)
    {
        return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
    }

    public static T Static<T>(Type owner, string name)
    {
        return (T)owner.GetField(name, BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
    }

    public static Creature Selected => Field<Creature>(Editor, "selectedCreature");

    /// <summary>
    /// Selects a creature by pressing on its head, as a user does, and lets go. The swimmer's head
    /// can pass under another creature or out of the window, so, like a user, it tries again.
    /// </summary>
    public static void Select(Creature creature)
    {
        for (int i = 0; i < 50 && Selected != creature; i++)
        {
            Deselect();
            Frame(5);
            Click(creature.SegmentPosition(0));
        }
        Assert.Same(creature, Selected);
    }

    /// <summary>Presses on empty space, which clears the selection, again if the swimmer was passing there.</summary>
    public static void Deselect()
    {
        for (int i = 0; i == 0 || (i < 50 && Selected != null); i++)
        {
            Frame(i == 0 ? 0 : 5);
            Click(new Vector2(5, 5));
        }
    }
}
