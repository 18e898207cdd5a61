/*
 * Runs the simulation loop as a MonoGame Game: it builds a few creatures at startup, reads
 * keyboard and mouse edges in each Update to select, drag and restyle them, and in each Draw
 * renders creatures, UI, one-frame debug shapes and queued sprites and text. Other classes use its
 * static members to add creatures, UI elements, debug shapes, text and sprites, and to run named
 * timers. These static lists are created in Initialize, so those calls work only after it has run.
 * Update starts the 'Full Cycle' timer and Draw stops it, prints the timers marked for printing,
 * then clears their per-frame times.
 */
using System;
using System.Collections.Generic;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Audio;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using ShapeUtils;
using Fish.UI;
using Fish.Patterns;
using Fish.DebugShapes;
using System.Diagnostics;
using System.Linq;

namespace Fish
{
    public class Game1 : Game
    {
        /// <summary>
        /// Copy of the base window held in a static field, so code with no Game1 reference can
        /// reach it; it is set in the constructor.
        /// </summary>
        public static GameWindow gameWindow;

        GraphicsDeviceManager _graphics;
        SpriteBatch _spriteBatch;

        public static SpriteFont largeFont;
        public static SpriteFont mediumFont;
        public static SpriteFont smallFont;

        public static Texture2D plusSymbol;
        public static Texture2D leftArrowSymbol;
        public static Texture2D circleSymbol;
        public static Texture2D rightArrowSymbol;
        public static Texture2D minusSymbol;

        public static Texture2D visibleIcon;
        public static Texture2D hiddenIcon;
        public static Texture2D trashIcon;
        public static Texture2D triangleIcon;
        public static Texture2D starIcon;

        private bool outlineSelected = true;

        /// <summary>
        /// Cached from the back buffer size set in the constructor and read through ScreenWidth and
        /// ScreenHeight.
        /// </summary>
        private static int screenWidth;
        private static int screenHeight;

        private static List<Creature> creatures;

        /// <summary>
        /// Input from the previous HandleInputs call; KeyPress, MousePress, MouseHold and
        /// MouseRelease compare the current state against these to detect edges.
        /// </summary>
        private static KeyboardState preKS;
        private static MouseState preMS;

        /// <summary>
        /// selected stays set after the button is released, while dragging and draggingSegment are
        /// set only from a press on a segment until the left button comes up.
        /// </summary>
        private Creature selected;
        private bool highlightSelectedSegments;
        private Creature dragging;
        private int draggingSegment;
        /// <summary>
        /// Computed by the dragged creature at the press and added to the mouse position on each
        /// following drag frame.
        /// </summary>
        private Vector2 dragOffset;

        private bool showUI = true;
        private static List<UIElement> UI;

        /// <summary>
        /// Filled during the frame and drawn in one SpriteBatch pass after all shapes, then
        /// emptied, so an entry must be queued again every frame to stay visible.
        /// </summary>
        private static List<QueueText> textQueue;
        private static List<QueueSprite> spriteQueue;

        public static int ScreenWidth { get => screenWidth; }
        public static int ScreenHeight { get => screenHeight; }

        /// <summary>
        /// Drawn once in Draw and cleared right after, so a shape must be added every frame to stay
        /// on screen.
        /// </summary>
        private static List<DebugShape> debugShapes;

        /// <summary>
        /// Timers keyed by their label; StartTimer adds an entry on first use.
        /// </summary>
        private static Dictionary<string, DebugTimer> debugTimers;

        private static float gameSeconds; // continuously updated total in seconds

        public static float GameSeconds { get => gameSeconds; }
        /// <summary>
        /// Applies a 1500 by 1000 back buffer at once, so the cached screen size is ready before
        /// Initialize and anything that reads ScreenWidth or ScreenHeight.
        /// </summary>
        public Game1()
        {
            _graphics = new GraphicsDeviceManager(this);
            Content.RootDirectory = "Content";
            IsMouseVisible = true;

            gameWindow = base.Window;
            ShapeBatch.EnableAntialiasing(_graphics);

            _graphics.PreferredBackBufferWidth = 1500;
            _graphics.PreferredBackBufferHeight = 1000;
            _graphics.ApplyChanges();

            screenWidth = _graphics.PreferredBackBufferWidth;
            screenHeight = _graphics.PreferredBackBufferHeight;
        }

        /// <summary>
        /// The lists must be created before base.Initialize, because base.Initialize calls
        /// LoadContent, which adds the editor menu to UI.
        /// </summary>
        protected override void Initialize()
        {
            UI = new List<UIElement>();

            creatures = new List<Creature>();
            debugShapes = new List<DebugShape>();
            debugTimers = new Dictionary<string, DebugTimer>();
            spriteQueue = new List<QueueSprite>();
            textQueue = new List<QueueText>();

            // subject creature
            Creature c = new Creature(new Vector2[] { new Vector2(300, 100),
                                                    new Vector2(400, 200),
                                                    new Vector2(350, 300),
                                                    new Vector2(375, 400),
                                                    new Vector2(425, 350),
                                                    new Vector2(475, 350)});

            // The first creature receives seven patterns: three triangles, then star, triangle,
            // star, triangle.
            creatures.Add(c);
            // patterns
            for (int i = 0; i < 3; i++)
            {
                creatures[0].AddPattern(new TrianglePattern(true, 0f, true, 0f));
            }
            creatures[0].AddPattern(new StarPattern());
            creatures[0].AddPattern(new TrianglePattern(true, 0f, true, 0f));
            creatures[0].AddPattern(new StarPattern());
            creatures[0].AddPattern(new TrianglePattern(true, 0f, true, 0f));

            // The second creature is built from ten points and receives four triangle-and-star
            // pairs plus one more star, nine patterns in all.
            creatures.Add(new Creature(new Vector2[] { new Vector2(500,200),
                                                        new Vector2(550, 300),
                                                        new Vector2(400,100),
                                                        new Vector2(401,100),
                                                        new Vector2(402,100),
                                                        new Vector2(43,200),
                                                        new Vector2(404,300),
                                                        new Vector2(405,100),
                                                        new Vector2(406,100),
                                                        new Vector2(407,100)}));
            for (int i = 0; i < 4; i++)
            {
                creatures[1].AddPattern(new TrianglePattern(true, MyFuncs.Truncate(MyFuncs.RandomFloat(0.0f, 0f), 2), true, MyFuncs.Truncate(MyFuncs.RandomFloat(0f, 0.4f), 2)));

                float s = MyFuncs.Truncate(MyFuncs.RandomFloat(0.2f, 0.8f), 2);
                creatures[1].AddPattern(new StarPattern(s));
            }
            creatures[1].AddPattern(new StarPattern(0.2f));
            // Only the first creature has its segment sizes and lengths randomized here, and this
            // happens before it is shifted.
            creatures[0].RandomizeSegmentSizes(15, 55);
            creatures[0].RandomizeSegmentLengths(100, 120);
            creatures[0].ShiftCreature(new Vector2(300, 300));

            Vector2[] vertices;
            Vector2[] pathPoints;
            vertices = new Vector2[10];
            pathPoints = new Vector2[10];
            // The first nine path points are random positions within the screen; the tenth repeats
            // the first so the path closes into a loop.
            for (int i = 0; i < pathPoints.Length - 1; i++)
            {
                pathPoints[i] = MyFuncs.RandomPoint(ScreenWidth, ScreenHeight);
            }
            pathPoints[pathPoints.Length - 1] = pathPoints[0];
            // Body vertices fall in a 100 by 100 area, independent of where the path runs.
            for (int i = 0; i < vertices.Length; i++)
            {
                vertices[i] = MyFuncs.RandomPoint(100, 100);
            }

            // Count - 1 indexes the creature just added, so the two randomizing calls act on the
            // path creature.
            creatures.Add(new PathCreature(vertices, pathPoints));
            creatures[creatures.Count - 1].RandomizeSegmentLengths(20, 30);
            creatures[creatures.Count - 1].RandomizeSegmentSizes(6, 10);

            // Seeds the previous keyboard state so a key already held at startup is not read as a
            // press on the first frame.
            preKS = Keyboard.GetState();

            base.Initialize();
        }

        protected override void LoadContent()
        {
            _spriteBatch = new SpriteBatch(GraphicsDevice);

            largeFont = Content.Load<SpriteFont>("Cascadia32");
            mediumFont = Content.Load<SpriteFont>("Cascadia18");
            smallFont = Content.Load<SpriteFont>("Cascadia12");

            // outlineMode is fixed to false, so the five arrow and sign textures load their Symbol
            // assets; setting it to true would load the Outline assets for all five.
            bool outlineMode = false;

            leftArrowSymbol = Content.Load<Texture2D>("Left" + (outlineMode ? "Outline" : "Symbol"));
            rightArrowSymbol = Content.Load<Texture2D>("Right" + (outlineMode ? "Outline" : "Symbol"));
            circleSymbol = Content.Load<Texture2D>("Circle" + (outlineMode ? "Outline" : "Symbol"));
            plusSymbol = Content.Load<Texture2D>("Plus" + (outlineMode ? "Outline" : "Symbol"));
            minusSymbol = Content.Load<Texture2D>("Minus" + (outlineMode ? "Outline" : "Symbol"));
            visibleIcon = Content.Load<Texture2D>("Visible");
            hiddenIcon = Content.Load<Texture2D>("Hidden");
            trashIcon = Content.Load<Texture2D>("TrashIcon");
            triangleIcon = Content.Load<Texture2D>("TriangleIcon");
            starIcon = Content.Load<Texture2D>("StarIcon");

            // The same editor menu singleton is used by HandleInputs for hit tests and selection.
            UI.Add(Fish.UI.EditorMenu.Instance);
        }

        protected override void Update(GameTime gameTime)
        {
            MyFuncs.UpdateMouseState();
            // Total elapsed game time in seconds, stored as a float for static readers through
            // GameSeconds.
            gameSeconds = (float)gameTime.TotalGameTime.TotalSeconds;

            // 'Full Cycle' is stopped only at the end of Draw; 'Update Draw' is stopped at the end
            // of Update and started again in Draw.
            StartTimer("Full Cycle");
            StartTimer("Update Draw");
            StartTimer("Update");
            // Input is handled before the creatures update, so a drag move made this frame is
            // already in place when Creature.Update runs.
            HandleInputs();

            for (int i = 0; i < creatures.Count; i++)
            {
                creatures[i].Update();
            }
            for (int i = 0; i < UI.Count; i++)
            {
                UI[i].Update();
            }

            base.Update(gameTime);

            StopTimer("Update");
            StopTimer("Update Draw");
        }

        protected override void Draw(GameTime gameTime)
        {
            StartTimer("Update Draw");
            StartTimer("Draw");
            // Clearing with a fixed background color wipes the previous frame before any shape is
            // drawn.
            GraphicsDevice.Clear(new Color(225, 212, 219));

            // Everything between Begin and End goes through ShapeBatch; sprites and text come in a
            // separate SpriteBatch pass afterwards, so they draw on top of all shapes.
            ShapeBatch.Begin(GraphicsDevice);
            // draw the creatures
            StartTimer("Draw Creatures");
            for (int i = 0; i < creatures.Count; i++)
            {
                creatures[i].Draw();

                if (creatures[i].Equals(selected) && outlineSelected)
                {
                    if (highlightSelectedSegments)
                    {
                        selected.HighlightAllSegments();
                    }
                }
            }
            StopTimer("Draw Creatures");

            // Drawn after every creature so the grabbed segment's highlight is not covered by any
            // of them.
            if (dragging != null) { dragging.HighlightSegment(draggingSegment); }

            // The H key toggles showUI; when hidden, the UI is still updated each frame, only not
            // drawn.
            if (showUI)
            {
                for (int i = 0; i < UI.Count; i++)
                {
                    UI[i].Draw();
                }
            }

            // Debug shapes are drawn after the UI, so they appear over it.
            for (int i = 0; i < debugShapes.Count; i++)
            {
                debugShapes[i].Draw();
            }
            debugShapes.Clear();

            ShapeBatch.End();

            _spriteBatch.Begin();
            for (int i = 0; i < spriteQueue.Count; i++)
            {
                spriteQueue[i].Draw(_spriteBatch);
            }
            spriteQueue.Clear();
            for (int i = 0; i < textQueue.Count; i++)
            {
                textQueue[i].Draw(_spriteBatch);
            }
            textQueue.Clear();
            _spriteBatch.End();

            base.Draw(gameTime);

            StopTimer("Draw");
            StopTimer("Update Draw");
            StopTimer("Full Cycle");
            // Printing follows the last StopTimer so frame times are complete, and per-frame times
            // are cleared only after they are printed.
            PrintTimers();
            ResetFrameTimers();
        }

        /// <summary>
        /// Reads the current input once, acts on edges against the previous state, then stores the
        /// current state; the store must stay last, or every edge test in this call would compare a
        /// state with itself.
        /// </summary>
        private void HandleInputs()
        {
            KeyboardState ks = Keyboard.GetState();
            MouseState ms = Mouse.GetState();

            // A new left press reaches the creatures unless it lands on the editor menu while that
            // menu is visible; over a hidden menu it still counts.
            if (MousePress(ms, 1) && !(Fish.UI.EditorMenu.Instance.Contains(ms.Position.ToVector2()) && Fish.UI.EditorMenu.Instance.visible))
            {
                if (dragging == null)
                {
                    Vector2 m = ms.Position.ToVector2();
                    // Creatures are tested in list order and the first hit wins, so earlier
                    // creatures take precedence where segments overlap; MouseOnSegment returns -1
                    // for a miss.
                    for (int i = 0; i < creatures.Count; i++)
                    {
                        int segment = creatures[i].MouseOnSegment(m);
                        if (segment != -1)
                        {
                            dragging = creatures[i];
                            selected = creatures[i];
                            draggingSegment = segment;
                            dragOffset = dragging.MouseOffset(m, draggingSegment);
                            Fish.UI.EditorMenu.Instance.SelectCreature(selected, segment);
                            break;
                        }
                    }
                    // A press that hits no segment clears the selection and tells the menu with
                    // segment -1.
                    if (dragging == null) { selected = null; Fish.UI.EditorMenu.Instance.SelectCreature(null, -1); }
                }
            }
            else if (dragging != null)
            {
                // Movement starts on the frame after the press, because MouseHold needs the button
                // down in both the previous and the current state.
                if (MouseHold(ms, 1))
                {
                    dragging.MoveCreature(ms.Position.ToVector2() + dragOffset, draggingSegment);
                }
                else
                {
                    // Any frame with the button up ends the drag, but selected is kept.
                    dragging = null;
                    draggingSegment = -1;
                }
            }

            // The render mode keys form an else-if chain, so if several are pressed in one frame
            // only the first in A, S, D, F order applies, and it applies to every creature.
            if (KeyPress(ks, Keys.A))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].Render = Creature.RenderMode.Linear;
                }
            }
            else if (KeyPress(ks, Keys.S))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].Render = Creature.RenderMode.LinearPoints;
                }
            }
            else if (KeyPress(ks, Keys.D))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].Render = Creature.RenderMode.Spline;
                }
            }
            else if (KeyPress(ks, Keys.F))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].Render = Creature.RenderMode.SplinePoints;
                }
            }

            // R, O and 2 flip each creature's own flag, so creatures whose flags differed still
            // differ after the toggle.
            if (KeyPress(ks, Keys.R))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].DoDrawPatterns = !creatures[i].DoDrawPatterns;
                }
            }

            // Z and X each change SplineSamples by 5 and are checked separately, so both run when
            // pressed in the same frame.
            if (KeyPress(ks, Keys.Z))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].SplineSamples -= 5;
                }
            }
            if (KeyPress(ks, Keys.X))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].SplineSamples += 5;
                }
            }
            if (KeyPress(ks, Keys.O))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].DoDrawOutline = !creatures[i].DoDrawOutline;
                }
            }

            if (KeyPress(ks, Keys.D2))
            {
                for (int i = 0; i < creatures.Count; i++)
                {
                    creatures[i].savePatternTriangles = !creatures[i].savePatternTriangles;
                }
            }
            // Keys 3 and 4 switch printing on or off for every timer that exists at that moment;
            // timers created later keep the setting they start with.
            if (KeyPress(ks, Keys.D3))
            {
                PrintAllTimers(true);
            }

            if (KeyPress(ks, Keys.D4))
            {
                PrintAllTimers(false);
            }

            if (KeyPress(ks, Keys.I))
            {
                outlineSelected = !outlineSelected;
            }
            if (KeyPress(ks, Keys.U))
            {
                highlightSelectedSegments = !highlightSelectedSegments;
            }
            if (KeyPress(ks, Keys.H))
            {
                showUI = !showUI;
            }

            preKS = ks;
            preMS = ms;
        }

        /// <summary>
        /// True only on the frame the key goes from up to down.
        /// </summary>
        private static bool KeyPress(KeyboardState ks, Keys key)
        {
            return preKS.IsKeyUp(key) && ks.IsKeyDown(key);
        }

        /// <summary>
        /// Button 1 is left, 2 is right and 3 is middle, and any other number gives false; the
        /// result is true only on the frame the button goes down.
        /// </summary>
        private static bool MousePress(MouseState ms, int mouseButton)
        {
            if (mouseButton == 1) return preMS.LeftButton == ButtonState.Released && ms.LeftButton == ButtonState.Pressed;
            else if (mouseButton == 2) return preMS.RightButton == ButtonState.Released && ms.RightButton == ButtonState.Pressed;
            else if (mouseButton == 3) return preMS.MiddleButton == ButtonState.Released && ms.MiddleButton == ButtonState.Pressed;
            else return false;

        }

        /// <summary>
        /// True while the button is down in both the previous and the current state, so it is false
        /// on the press frame itself.
        /// </summary>
        private static bool MouseHold(MouseState ms, int mouseButton)
        {
            if (mouseButton == 1) return preMS.LeftButton == ButtonState.Pressed && ms.LeftButton == ButtonState.Pressed;
            else if (mouseButton == 2) return preMS.RightButton == ButtonState.Pressed && ms.RightButton == ButtonState.Pressed;
            else if (mouseButton == 3) return preMS.MiddleButton == ButtonState.Pressed && ms.MiddleButton == ButtonState.Pressed;
            else return false;
        }

        /// <summary>
        /// True only on the frame the button goes from down to up.
        /// </summary>
        private static bool MouseRelease(MouseState ms, int mouseButton)
        {
            if (mouseButton == 1) return preMS.LeftButton == ButtonState.Pressed && ms.LeftButton == ButtonState.Released;
            else if (mouseButton == 2) return preMS.RightButton == ButtonState.Pressed && ms.RightButton == ButtonState.Released;
            else if (mouseButton == 3) return preMS.MiddleButton == ButtonState.Pressed && ms.MiddleButton == ButtonState.Released;
            else return false;
        }

        internal static void AddCreature(Creature c)
        {
            creatures.Add(c);
        }

        /// <summary>
        /// List.Remove does nothing when the creature is not in the list.
        /// </summary>
        internal static void RemoveCreature(Creature c)
        {
            creatures.Remove(c);
        }

        public static void AddDebugShape(DebugShape debugShape)
        {
            debugShapes.Add(debugShape);
        }
        public static void AddQueueText(QueueText queueText)
        {
            textQueue.Add(queueText);
        }
        public static void AddQueueSprite(QueueSprite queueSprite)
        {
            spriteQueue.Add(queueSprite);
        }
        public static void AddUI(UIElement element)
        {
            UI.Add(element);
        }

        /// <summary>
        /// Adds only when the key is new, so an existing timer keeps its accumulated time.
        /// </summary>
        public static void AddTimer(string key)
        {
            if (!debugTimers.ContainsKey(key))
            {
                debugTimers.Add(key, new DebugTimer(key));
            }
        }
        /// <summary>
        /// A removed timer that Update or Draw starts by name is created again on the next
        /// StartTimer.
        /// </summary>
        public static void RemoveTimer(string key)
        {
            if (debugTimers.ContainsKey(key))
            {
                debugTimers.Remove(key);
            }
        }

        /// <summary>
        /// Keys that are not present are ignored.
        /// </summary>
        public static void PrintTimer(string key, bool doPrint)
        {
            if (debugTimers.ContainsKey(key))
            {
                debugTimers[key].doPrint = doPrint;
            }
        }

        public static void PrintAllTimers(bool doPrint)
        {
            if (debugTimers.Count > 0)
            {
                foreach (KeyValuePair<string, DebugTimer> kvp in debugTimers)
                {
                    kvp.Value.doPrint = doPrint;
                }
            }
        }

        /// <summary>
        /// Creates the timer on first use, so callers do not need AddTimer beforehand.
        /// </summary>
        public static void StartTimer(string key)
        {
            if (debugTimers.ContainsKey(key))
            {
                debugTimers[key].Start();
            }
            else
            {
                debugTimers.Add(key, new DebugTimer(key));
                debugTimers[key].Start();
            }
        }
        /// <summary>
        /// Keys that are not present are ignored, so stopping a timer that was never started has no
        /// effect.
        /// </summary>
        public static void StopTimer(string key)
        {
            if (debugTimers.ContainsKey(key))
            {
                debugTimers[key].Stop();
            }
        }
        /// <summary>
        /// Returns null for an absent key, because TryGetValue leaves the out value at its default.
        /// </summary>
        public static DebugTimer GetTimer(string key)
        {
            DebugTimer debugTimer;
            debugTimers.TryGetValue(key, out debugTimer);
            return debugTimer;
        }
        /// <summary>
        /// -1 marks an absent key; otherwise the timer's accumulated total is returned.
        /// </summary>
        public static double GetTimerSeconds(string key)
        {
            DebugTimer debugTimer;
            debugTimers.TryGetValue(key, out debugTimer);
            if (debugTimer != null) return debugTimer.TotalTime;
            return -1;
        }
        /// <summary>
        /// -1 marks an absent key; otherwise the time gathered since the last per-frame reset is
        /// returned.
        /// </summary>
        public static double GetTimerFrameSeconds(string key)
        {
            DebugTimer debugTimer;
            debugTimers.TryGetValue(key, out debugTimer);
            if (debugTimer != null) return debugTimer.FrameTime;
            return -1;
        }

        /// <summary>
        /// The indexer on 'Full Cycle' throws if that key is missing; Update creates it through
        /// StartTimer each frame. Shares use double division, so a zero full time gives NaN or
        /// infinity rather than an exception; for example, a frame time of 0.004 s against 0.016 s
        /// prints as 25.0 % with the P1 format.
        /// </summary>
        private static void PrintTimers()
        {
            List<DebugTimer> debugTimersList = new List<DebugTimer>();
            double fullCycleTime = debugTimers["Full Cycle"].TotalTime;
            double fullFrameTime = debugTimers["Full Cycle"].FrameTime;
            foreach (KeyValuePair<string, DebugTimer> kvp in debugTimers)
            {
                debugTimersList.Add(kvp.Value);
            }
            foreach (DebugTimer timer in debugTimersList)
            {
                if (timer.doPrint)
                {
                    Debug.WriteLine(timer);
                    Debug.WriteLine(string.Format("{0:P1} of frame time, {1:P1} of total time", timer.FrameTime / fullFrameTime, timer.TotalTime / fullCycleTime));
                }
            }
        }

        /// <summary>
        /// Clears only the per-frame time, so totals keep accumulating across frames.
        /// </summary>
        private static void ResetFrameTimers()
        {
            foreach (KeyValuePair<string, DebugTimer> kvp in debugTimers)
            {
                kvp.Value.ResetTimeThisFrame();
            }
        }
        /// <summary>
        /// Calls Reset on every timer, not just the per-frame part that ResetFrameTimers clears.
        /// </summary>
        private static void ResetTimers()
        {
            foreach (KeyValuePair<string, DebugTimer> kvp in debugTimers)
            {
                kvp.Value.Reset();
            }
        }
    }
}
