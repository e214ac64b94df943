// Stand-in for the engine's immediate-mode GUI (GUI, GUILayout, GUILayoutUtility, GUIStyle,
// Event). Controls are laid out in a simple flow: vertical groups stack, horizontal groups line
// up, and widths that expand share what the previous pass of the same group left over. Each
// control drawn during Repaint is recorded with its text and screen rect, and a button returns
// true when a click (MouseDown then MouseUp) lands inside its rect.
using System;
using System.Collections.Generic;
using System.Linq;

namespace UnityEngine
{
    public enum EventType { MouseDown = 0, MouseUp = 1, MouseDrag = 3, KeyDown = 4, Repaint = 7, Layout = 8, Used = 12 }

    public class Event
    {
        private readonly Vector2 _screenPosition;

        public Event(EventType type, Vector2 screenPosition, int button = 0)
        {
            this.type = rawType = type;
            _screenPosition = screenPosition;
            this.button = button;
        }

        public static Event current { get; set; } = new Event(EventType.Layout, default);
        public EventType type { get; set; }
        public EventType rawType { get; }
        public int button { get; }
        public Vector2 delta { get; set; }
        /// <summary>The pointer in the coordinates of the window or scroll view being drawn.</summary>
        public Vector2 mousePosition => _screenPosition - GUI.Origin;
        public void Use() => type = EventType.Used;
    }

    public class GUIStyleState
    {
        public Texture2D background;
        public Color textColor;
    }

    public class GUIStyle
    {
        public GUIStyleState normal = new GUIStyleState(), hover = new GUIStyleState(), active = new GUIStyleState();
        public RectOffset border = new RectOffset(), padding = new RectOffset();
        public int fontSize;
        public FontStyle fontStyle;
        public TextAnchor alignment;

        public GUIStyle() { }

        public GUIStyle(GUIStyle other)
        {
            normal = new GUIStyleState { background = other.normal.background, textColor = other.normal.textColor };
            hover = new GUIStyleState { background = other.hover.background, textColor = other.hover.textColor };
            active = new GUIStyleState { background = other.active.background, textColor = other.active.textColor };
            border = other.border;
            padding = other.padding;
            fontSize = other.fontSize;
            fontStyle = other.fontStyle;
            alignment = other.alignment;
        }

        public static GUIStyle none { get; } = new GUIStyle();
    }

    public enum FontStyle { Normal, Bold, Italic, BoldAndItalic }
    public enum TextAnchor { UpperLeft, UpperCenter, UpperRight, MiddleLeft, MiddleCenter, MiddleRight, LowerLeft, LowerCenter, LowerRight }

    public class GUIContent
    {
        public string text = "";
        public static GUIContent none { get; } = new GUIContent();
    }

    public class GUISkin
    {
        public GUIStyle label = new GUIStyle { padding = new RectOffset(2, 2, 2, 2) };
    }

    /// <summary>One control drawn during a Repaint: its kind, text, rect on screen and whether it was enabled.</summary>
    public class DrawnControl
    {
        public string kind, text;
        public Rect rect;
        public bool enabled;
        public override string ToString() => $"{kind} \"{text}\" {rect}{(enabled ? "" : " disabled")}";
    }

    public static class GUI
    {
        public delegate void WindowFunction(int id);

        /// <summary>The controls recorded during the last Repaint.</summary>
        public static readonly List<DrawnControl> Drawn = new List<DrawnControl>();
        internal static Vector2 Origin;
        private static int _controlId, _hotControl = -1;
        private static Vector2 _windowMove;

        public static bool enabled { get; set; } = true;
        public static Color contentColor { get; set; } = new Color(1f, 1f, 1f);
        public static GUISkin skin { get; } = new GUISkin();

        /// <summary>Starts a GUI pass for the host: resets control ids and the layout, and empties the record on Repaint.</summary>
        public static void BeginPass(Event e)
        {
            Event.current = e;
            _controlId = 0;
            Origin = default;
            enabled = true;
            if (e.type == EventType.Repaint) Drawn.Clear();
            if (e.type == EventType.MouseDown) _hotControl = -1;
            GUILayoutUtility.StartPass(new Rect(0f, 0f, Screen.width, Screen.height));
        }

        internal static void Record(string kind, string text, Rect rect)
        {
            if (Event.current.type == EventType.Repaint)
                Drawn.Add(new DrawnControl { kind = kind, text = text, rect = new Rect(rect.x + Origin.x, rect.y + Origin.y, rect.width, rect.height), enabled = enabled });
        }

        /// <summary>
        /// Button ignores its style and draws nothing; it only records itself during Repaint. Unity
        /// draws the button with the style.
        /// </summary>
        public static bool Button(Rect position, string text, GUIStyle style)
        {
            int id = _controlId++;
            Record("Button", text, position);
            Event e = Event.current;
            if (!enabled || e.button != 0 || !position.Contains(e.mousePosition)) return false;
            if (e.type == EventType.MouseDown)
            {
                _hotControl = id;
                e.Use();
            }
            else if (e.type == EventType.MouseUp && _hotControl == id)
            {
                _hotControl = -1;
                e.Use();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Label, Box and DrawTexture draw nothing and ignore the style, only recording the control
        /// during Repaint. Unity renders them with the style.
        /// </summary>
        public static void Label(Rect position, string text, GUIStyle style) => Record("Label", text, position);
        public static void Box(Rect position, GUIContent content, GUIStyle style) => Record("Box", content.text, position);
        public static void DrawTexture(Rect position, Texture image) => Record("Texture", image?.name ?? "", position);

        /// <summary>
        /// Unlike Unity, this Window draws no frame or title. It only records itself and runs func
        /// inside a layout area inset by the style's padding.
        /// </summary>
        public static Rect Window(int id, Rect clientRect, WindowFunction func, string text, GUIStyle style)
        {
            Record("Window", text, clientRect);
            Vector2 outer = Origin;
            Origin = outer + new Vector2(clientRect.x, clientRect.y);
            _windowMove = default;
            var padding = style?.padding ?? new RectOffset();
            GUILayoutUtility.Begin(new Rect(padding.left, padding.top, clientRect.width - padding.horizontal, clientRect.height - padding.vertical));
            func(id);
            GUILayoutUtility.End();
            Origin = outer;
            return new Rect(clientRect.x + _windowMove.x, clientRect.y + _windowMove.y, clientRect.width, clientRect.height);
        }

        /// <summary>A drag inside this part of the window moves the window.</summary>
        public static void DragWindow(Rect position)
        {
            Event e = Event.current;
            if (e.type == EventType.MouseDrag && position.Contains(e.mousePosition))
            {
                _windowMove = e.delta;
                e.Use();
            }
        }
    }

    public class GUILayoutOption
    {
        internal enum Kind { Width, Height, ExpandWidth, ExpandHeight }
        internal Kind kind;
        internal float value;
    }

    public static class GUILayout
    {
        public static GUILayoutOption Width(float width) => new GUILayoutOption { kind = GUILayoutOption.Kind.Width, value = width };
        public static GUILayoutOption Height(float height) => new GUILayoutOption { kind = GUILayoutOption.Kind.Height, value = height };
        public static GUILayoutOption ExpandWidth(bool expand) => new GUILayoutOption { kind = GUILayoutOption.Kind.ExpandWidth, value = expand ? 1f : 0f };
        public static GUILayoutOption ExpandHeight(bool expand) => new GUILayoutOption { kind = GUILayoutOption.Kind.ExpandHeight, value = expand ? 1f : 0f };

        public static void BeginVertical(params GUILayoutOption[] options) => BeginVertical(GUIStyle.none, options);
        public static void BeginVertical(GUIStyle style, params GUILayoutOption[] options) => GUILayoutUtility.BeginGroup(false, style, options);
        public static void EndVertical() => GUILayoutUtility.EndGroup();
        public static void BeginHorizontal(params GUILayoutOption[] options) => BeginHorizontal(GUIStyle.none, options);
        public static void BeginHorizontal(GUIStyle style, params GUILayoutOption[] options) => GUILayoutUtility.BeginGroup(true, style, options);
        public static void EndHorizontal() => GUILayoutUtility.EndGroup();

        /// <summary>
        /// The size comes from TextWidth and a fixed height (20 for a label, 22 for a button), not
        /// from the style's font. Unity measures the content with the style instead. For example,
        /// "Bread" gets 7 × 5 + 8 = 43 pixels.
        /// </summary>
        public static void Label(string text, GUIStyle style, params GUILayoutOption[] options) =>
            GUI.Label(GUILayoutUtility.GetRect(TextWidth(text), 20f, options), text, style);

        public static bool Button(string text, GUIStyle style, params GUILayoutOption[] options) =>
            GUI.Button(GUILayoutUtility.GetRect(TextWidth(text), 22f, options), text, style);

        public static void Space(float pixels) => GUILayoutUtility.Advance(pixels);
        public static void FlexibleSpace() => GUILayoutUtility.GetRect(0f, 0f, ExpandWidth(true));

        /// <summary>A view of fixed height whose content is shifted up by the scroll position.</summary>
        public static Vector2 BeginScrollView(Vector2 scrollPosition, GUIStyle style, params GUILayoutOption[] options)
        {
            // Unless a Height option is given, the view is always 300 high. The scroll position is
            // handed back unchanged, whereas Unity's BeginScrollView returns it as changed by the
            // user's scrolling.
            Rect view = GUILayoutUtility.GetRect(0f, 300f, options);
            GUILayoutUtility.BeginScroll(view, scrollPosition, style.padding);
            return scrollPosition;
        }

        public static void EndScrollView() => GUILayoutUtility.EndScroll();

        private static float TextWidth(string text) => 7f * text.Length + 8f;
    }

    public static class GUILayoutUtility
    {
        private class Group
        {
            public bool horizontal;
            public Rect area;
            public RectOffset padding;
            public float used, cross, fixedSum, extra;
            public int expanders, ordinal;
            public Vector2 scrollOrigin;
        }

        private static readonly Stack<Group> Groups = new Stack<Group>();
        private static readonly Dictionary<int, (float fixedSum, int expanders)> Measured = new Dictionary<int, (float, int)>();
        private static int _ordinal;
        private static Rect _last;

        internal static void StartPass(Rect area)
        {
            Groups.Clear();
            _scrollViews.Clear();
            _ordinal = 0;
            Begin(area);
        }

        internal static void Begin(Rect area) => Groups.Push(new Group { area = area, padding = new RectOffset() });

        internal static void End() => Groups.Pop();

        public static Rect GetLastRect() => _last;

        public static Rect GetRect(float width, float height, params GUILayoutOption[] options)
        {
            Group g = Groups.Peek();
            bool expandWidth = false, fixedWidth = false;
            foreach (var option in options)
            {
                switch (option.kind)
                {
                    case GUILayoutOption.Kind.Width: width = option.value; fixedWidth = true; break;
                    case GUILayoutOption.Kind.Height: height = option.value; break;
                    case GUILayoutOption.Kind.ExpandWidth: expandWidth = option.value > 0f; break;
                }
            }
            Rect r;
            if (g.horizontal)
            {
                if (expandWidth && !fixedWidth)
                {
                    g.expanders++;
                    g.fixedSum += width;
                    width += g.extra;
                }
                else g.fixedSum += width;
                r = new Rect(g.area.x + g.used, g.area.y, width, height);
                g.used += width;
                g.cross = Math.Max(g.cross, height);
            }
            else
            {
                if (!fixedWidth) width = g.area.width;
                r = new Rect(g.area.x, g.area.y + g.used, width, height);
                g.used += height;
                g.cross = Math.Max(g.cross, width);
            }
            return _last = r;
        }

        internal static void Advance(float pixels)
        {
            Group g = Groups.Peek();
            g.used += pixels;
            if (g.horizontal) g.fixedSum += pixels;
        }

        internal static void BeginGroup(bool horizontal, GUIStyle style, GUILayoutOption[] options)
        {
            Group parent = Groups.Peek();
            float width = parent.horizontal ? parent.area.width - parent.used : parent.area.width;
            foreach (var option in options)
                if (option.kind == GUILayoutOption.Kind.Width) width = option.value;
            float x = parent.horizontal ? parent.area.x + parent.used : parent.area.x;
            float y = parent.horizontal ? parent.area.y : parent.area.y + parent.used;
            var padding = style.padding;
            var g = new Group
            {
                horizontal = horizontal,
                padding = padding,
                ordinal = _ordinal++,
                area = new Rect(x + padding.left, y + padding.top, width - padding.horizontal, 0f)
            };
            if (Measured.TryGetValue(g.ordinal, out var m) && m.expanders > 0)
                g.extra = Math.Max(0f, (g.area.width - m.fixedSum) / m.expanders);
            Groups.Push(g);
        }

        internal static void EndGroup()
        {
            Group g = Groups.Pop();
            Measured[g.ordinal] = (g.fixedSum, g.expanders);
            float height = (g.horizontal ? g.cross : g.used) + g.padding.vertical;
            Group parent = Groups.Peek();
            var outer = new Rect(g.area.x - g.padding.left, g.area.y - g.padding.top, g.area.width + g.padding.horizontal, height);
            if (parent.horizontal)
            {
                parent.used += outer.width;
                parent.fixedSum += outer.width;
                parent.cross = Math.Max(parent.cross, height);
            }
            else parent.used += height;
            _last = outer;
        }

        internal static void BeginScroll(Rect view, Vector2 scroll, RectOffset padding)
        {
            Vector2 shift = new Vector2(view.x + padding.left, view.y + padding.top) - scroll;
            GUI.Origin += shift;
            Groups.Push(new Group { area = new Rect(0f, 0f, view.width - padding.horizontal, 0f), padding = new RectOffset(), scrollOrigin = shift, ordinal = _ordinal++, cross = view.height });
            _scrollViews.Push(view);
        }

        private static readonly Stack<Rect> _scrollViews = new Stack<Rect>();

        internal static void EndScroll()
        {
            Group g = Groups.Pop();
            GUI.Origin -= g.scrollOrigin;
            _last = _scrollViews.Pop();
        }
    }
}
