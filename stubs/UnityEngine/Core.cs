// Stand-in for the game engine's core (UnityEngine): objects, components and their hierarchy,
// input, time and the plain value types, with only the members that the plugin and the game
// stand-in use. The host drives it through EngineLoop.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace UnityEngine
{
    public class Object
    {
        internal static readonly List<Object> Live = new List<Object>();
        internal bool destroyed;

        public string name { get; set; }
        public HideFlags hideFlags { get; set; }

        public Object() { Live.Add(this); }

        /// <summary>A copy of the object, as a new live object.</summary>
        public static T Instantiate<T>(T original) where T : Object
        {
            // A shallow memberwise copy: a copied GameObject shares its component list and
            // transform with the original, while Unity clones the object with its components and
            // children.
            var copy = (T)original.MemberwiseClone();
            Live.Add(copy);
            return copy;
        }

        /// <summary>Destroys the object; a destroyed object compares equal to null.</summary>
        public static void Destroy(Object obj)
        {
            // Destruction happens at once, not at the end of the frame as in Unity. Only the
            // object's own components are destroyed; its child objects stay alive, whereas Unity
            // destroys them with the parent.
            if (obj is null || obj.destroyed) return;
            if (obj is GameObject go)
            {
                foreach (var component in go.components.ToArray()) Destroy(component);
                go.transform.SetParent(null);
            }
            if (obj is MonoBehaviour behaviour) EngineLoop.Send(behaviour, "OnDestroy");
            obj.destroyed = true;
            Live.Remove(obj);
        }

        public static bool operator ==(Object a, Object b)
        {
            bool aNull = a is null || a.destroyed, bNull = b is null || b.destroyed;
            return aNull || bNull ? aNull && bNull : ReferenceEquals(a, b);
        }

        public static bool operator !=(Object a, Object b) => !(a == b);
        public static implicit operator bool(Object o) => o != null;
        public override bool Equals(object other) => other is Object o ? this == o : other is null && destroyed;
        public override int GetHashCode() => base.GetHashCode();
    }

    [Flags]
    public enum HideFlags { None = 0, DontSave = 52, HideAndDontSave = 61 }

    public class ScriptableObject : Object
    {
        public static T CreateInstance<T>() where T : ScriptableObject, new() => new T();
    }

    public static class Resources
    {
        public static T[] FindObjectsOfTypeAll<T>() where T : Object => Object.Live.OfType<T>().ToArray();
    }

    public class Component : Object
    {
        public GameObject gameObject { get; internal set; }
        public Transform transform => gameObject.transform;
        public T GetComponent<T>() where T : Component => gameObject.GetComponent<T>();
        public T[] GetComponentsInChildren<T>(bool includeInactive) where T : Component => transform.GetComponentsInChildren<T>(includeInactive);

        /// <summary>The first T on this object or the nearest parent that has one.</summary>
        public T GetComponentInParent<T>() where T : Component
        {
            for (var t = transform; t != null; t = t.parent)
                if (t.GetComponent<T>() is T found) return found;
            return null;
        }
    }

    public class Behaviour : Component
    {
        public bool enabled { get; set; } = true;
    }

    public class MonoBehaviour : Behaviour
    {
        /// <summary>Calls the named method of this behaviour once the delay has passed.</summary>
        public void Invoke(string methodName, float time) => EngineLoop.Schedule(this, methodName, Time.time + time);
    }

    public class GameObject : Object
    {
        internal readonly List<Component> components = new List<Component>();
        private bool _active = true;

        public Transform transform { get; }

        /// <summary>A RectTransform among the component types makes the object a UI element.</summary>
        public GameObject(string name = "GameObject", params Type[] components)
        {
            this.name = name;
            // Only RectTransform is read from the component types; the others are not added,
            // unlike Unity, which adds one component of each listed type.
            transform = components.Contains(typeof(RectTransform)) ? new RectTransform { gameObject = this } : new Transform { gameObject = this };
        }

        public bool activeSelf => _active;
        public bool activeInHierarchy => _active && (transform.parent == null || transform.parent.gameObject.activeInHierarchy);
        /// <summary>
        /// Sets the flag only; Unity also calls OnEnable or OnDisable on the object's behaviours.
        /// </summary>
        public void SetActive(bool value) => _active = value;

        /// <summary>Adds the component and, as the engine does, calls its Awake at once.</summary>
        public T AddComponent<T>() where T : Component, new()
        {
            var component = new T { gameObject = this, name = name };
            components.Add(component);
            // Awake runs even when the object is inactive and OnEnable is never sent, whereas
            // Unity waits for the object to become active and then calls both.
            if (component is MonoBehaviour behaviour) EngineLoop.Send(behaviour, "Awake");
            return component;
        }

        public T GetComponent<T>() where T : Component => components.OfType<T>().FirstOrDefault();
    }

    public class Transform : Component
    {
        private readonly List<Transform> _children = new List<Transform>();

        public Transform parent { get; private set; }
        /// <summary>Position in the world; for a UI element, in screen pixels from the bottom-left.</summary>
        public Vector3 position { get; set; }
        public Vector3 forward { get; set; } = new Vector3(0f, 0f, 1f);

        /// <summary>
        /// Only relinks the hierarchy: position is a plain world value, so a child does not move
        /// with its parent as it would in Unity.
        /// </summary>
        public void SetParent(Transform newParent)
        {
            parent?._children.Remove(this);
            parent = newParent;
            newParent?._children.Add(this);
        }

        /// <summary>
        /// A root object always gives 0 here; Unity gives its index among the scene's root objects.
        /// </summary>
        public int GetSiblingIndex() => parent == null ? 0 : parent._children.IndexOf(this);

        public bool IsChildOf(Transform other)
        {
            for (var t = this; t != null; t = t.parent)
                if (t == other) return true;
            return false;
        }

        /// <summary>This object's and its descendants' components of T, depth first.</summary>
        public new T[] GetComponentsInChildren<T>(bool includeInactive) where T : Component
        {
            var found = new List<T>();
            Collect(found, includeInactive);
            return found.ToArray();
        }

        private void Collect<T>(List<T> found, bool includeInactive) where T : Component
        {
            if (!includeInactive && !gameObject.activeInHierarchy) return;
            found.AddRange(gameObject.components.OfType<T>());
            foreach (var child in _children) child.Collect(found, includeInactive);
        }
    }

    /// <summary>A UI element's transform: a rect of sizeDelta centred on its position.</summary>
    public class RectTransform : Transform
    {
        public Vector2 sizeDelta { get; set; } = new Vector2(100f, 100f);

        /// <summary>Bottom-left, top-left, top-right, bottom-right.</summary>
        public void GetWorldCorners(Vector3[] fourCornersArray)
        {
            // Pivot, anchors, rotation and scale are ignored; the rect is always centred on
            // position.
            float w = sizeDelta.x / 2f, h = sizeDelta.y / 2f;
            fourCornersArray[0] = position + new Vector3(-w, -h, 0f);
            fourCornersArray[1] = position + new Vector3(-w, h, 0f);
            fourCornersArray[2] = position + new Vector3(w, h, 0f);
            fourCornersArray[3] = position + new Vector3(w, -h, 0f);
        }
    }

    /// <summary>An axis-aligned box of the given size, centred on the object's position.</summary>
    public class Collider : Component
    {
        public bool enabled { get; set; } = true;
        public Vector3 size { get; set; } = new Vector3(1f, 1f, 1f);
    }

    /// <summary>
    /// Camera.main here takes the first enabled camera without checking for the MainCamera tag that
    /// Unity requires.
    /// </summary>
    public class Camera : Behaviour
    {
        /// <summary>The first enabled camera.</summary>
        public static Camera main => Object.Live.OfType<Camera>().FirstOrDefault(c => c.enabled);
    }

    public struct Ray
    {
        public Vector3 origin, direction;
        public Ray(Vector3 origin, Vector3 direction) { this.origin = origin; this.direction = direction; }
    }

    public struct RaycastHit
    {
        public Collider collider { get; internal set; }
        public float distance { get; internal set; }
    }

    public enum QueryTriggerInteraction { UseGlobal, Ignore, Collide }

    public static class Physics
    {
        /// <summary>Fills results with the colliders the ray meets within maxDistance; returns how many.</summary>
        public static int RaycastNonAlloc(Ray ray, RaycastHit[] results, float maxDistance, int layerMask, QueryTriggerInteraction queryTriggerInteraction)
        {
            // Unlike Unity, layerMask and queryTriggerInteraction are ignored, the direction is
            // not normalised so distance counts lengths of it, and a ray starting inside a box
            // hits it at distance 0 where Unity would miss that collider.
            int count = 0;
            foreach (var collider in Object.Live.OfType<Collider>())
            {
                if (count == results.Length) break;
                if (!collider.enabled || !collider.gameObject.activeInHierarchy) continue;
                float near = 0f, far = maxDistance;
                Vector3 min = collider.transform.position - collider.size * 0.5f, max = collider.transform.position + collider.size * 0.5f;
                for (int axis = 0; axis < 3 && near <= far; axis++)
                {
                    float o = ray.origin[axis], d = ray.direction[axis];
                    if (Math.Abs(d) < 1e-6f)
                    {
                        if (o < min[axis] || o > max[axis]) near = far + 1f;
                        continue;
                    }
                    float t1 = (min[axis] - o) / d, t2 = (max[axis] - o) / d;
                    near = Math.Max(near, Math.Min(t1, t2));
                    far = Math.Min(far, Math.Max(t1, t2));
                }
                if (near <= far) results[count++] = new RaycastHit { collider = collider, distance = near };
            }
            return count;
        }
    }

    public static class Time
    {
        public static float time { get; internal set; }
        public static float unscaledTime => time;
        public static float deltaTime { get; internal set; } = 1f / 60f;
    }

    public static class Screen
    {
        public static int width { get; set; } = 1920;
        public static int height { get; set; } = 1080;
    }

    public enum CursorLockMode { None, Locked, Confined }

    public static class Cursor
    {
        public static bool visible { get; set; }
        public static CursorLockMode lockState { get; set; } = CursorLockMode.Locked;
    }

    /// <summary>Answers from the keys and buttons that the host set for the current frame.</summary>
    public static class Input
    {
        internal static HashSet<KeyCode> Down = new HashSet<KeyCode>(), Held = new HashSet<KeyCode>(), Up = new HashSet<KeyCode>();

        public static Vector2 mouseScrollDelta { get; internal set; }
        public static bool GetKeyDown(KeyCode key) => Down.Contains(key);
        public static bool GetKey(KeyCode key) => Held.Contains(key) || Down.Contains(key);
        public static bool GetKeyUp(KeyCode key) => Up.Contains(key);
        public static bool GetMouseButtonDown(int button) => GetKeyDown(KeyCode.Mouse0 + button);
        public static bool GetMouseButtonUp(int button) => GetKeyUp(KeyCode.Mouse0 + button);
    }

    public enum KeyCode
    {
        None = 0, Backspace = 8, Tab = 9, Return = 13, Escape = 27, Space = 32,
        Alpha0 = 48, Alpha1, Alpha2, Alpha3, Alpha4, Alpha5, Alpha6, Alpha7, Alpha8, Alpha9,
        A = 97, B, C, D, E, F, G, H, I, J, K, L, M, N, O, P, Q, R, S, T, U, V, W, X, Y, Z,
        F1 = 282, F2, F3, F4, F5, F6, F7, F8, F9, F10, F11, F12,
        RightShift = 303, LeftShift, RightControl, LeftControl, RightAlt, LeftAlt,
        Mouse0 = 323, Mouse1, Mouse2
    }

    public static class Mathf
    {
        public static float Max(float a, float b) => Math.Max(a, b);
        public static int Max(int a, int b) => Math.Max(a, b);
        public static float Min(float a, float b) => Math.Min(a, b);
        public static int Min(int a, int b) => Math.Min(a, b);
        public static float Abs(float f) => Math.Abs(f);
        public static float Sqrt(float f) => (float)Math.Sqrt(f);
        public static float Clamp(float value, float min, float max) => value < min ? min : value > max ? max : value;
        public static float Clamp01(float value) => Clamp(value, 0f, 1f);
    }

    public struct Vector2
    {
        public float x, y;
        public Vector2(float x, float y) { this.x = x; this.y = y; }
        public static Vector2 operator +(Vector2 a, Vector2 b) => new Vector2(a.x + b.x, a.y + b.y);
        public static Vector2 operator -(Vector2 a, Vector2 b) => new Vector2(a.x - b.x, a.y - b.y);
    }

    public struct Vector3
    {
        public float x, y, z;
        public Vector3(float x, float y, float z) { this.x = x; this.y = y; this.z = z; }
        /// <summary>
        /// Any index other than 0 or 1 gives z; Unity throws for an index outside 0 to 2.
        /// </summary>
        public float this[int axis] => axis == 0 ? x : axis == 1 ? y : z;
        public static Vector3 operator +(Vector3 a, Vector3 b) => new Vector3(a.x + b.x, a.y + b.y, a.z + b.z);
        public static Vector3 operator -(Vector3 a, Vector3 b) => new Vector3(a.x - b.x, a.y - b.y, a.z - b.z);
        public static Vector3 operator *(Vector3 a, float f) => new Vector3(a.x * f, a.y * f, a.z * f);
        public static float Distance(Vector3 a, Vector3 b) => (float)Math.Sqrt((a.x - b.x) * (a.x - b.x) + (a.y - b.y) * (a.y - b.y) + (a.z - b.z) * (a.z - b.z));
        public override string ToString() => $"({x:0.#}, {y:0.#}, {z:0.#})";
    }

    public struct Color
    {
        public float r, g, b, a;
        public Color(float r, float g, float b, float a = 1f) { this.r = r; this.g = g; this.b = b; this.a = a; }
    }

    public struct Color32
    {
        public byte r, g, b, a;
        public Color32(byte r, byte g, byte b, byte a) { this.r = r; this.g = g; this.b = b; this.a = a; }
        public static implicit operator Color(Color32 c) => new Color(c.r / 255f, c.g / 255f, c.b / 255f, c.a / 255f);
    }

    public struct Rect
    {
        public float x, y, width, height;
        public Rect(float x, float y, float width, float height) { this.x = x; this.y = y; this.width = width; this.height = height; }
        public float xMax => x + width;
        public float yMax => y + height;
        public Vector2 center => new Vector2(x + width / 2f, y + height / 2f);
        public bool Contains(Vector2 point) => point.x >= x && point.x < xMax && point.y >= y && point.y < yMax;
        public override string ToString() => $"({x:0},{y:0},{width:0}x{height:0})";
    }

    public class RectOffset
    {
        public int left, right, top, bottom;
        public RectOffset() { }
        public RectOffset(int left, int right, int top, int bottom) { this.left = left; this.right = right; this.top = top; this.bottom = bottom; }
        public int horizontal => left + right;
        public int vertical => top + bottom;
    }

    public enum TextureFormat { RGBA32 = 4 }
    public enum TextureWrapMode { Repeat, Clamp }
    public enum FilterMode { Point, Bilinear, Trilinear }

    public class Texture : Object
    {
        public int width { get; protected set; }
        public int height { get; protected set; }
        public TextureWrapMode wrapMode { get; set; }
        public FilterMode filterMode { get; set; }
    }

    /// <summary>Keeps its pixels in memory, row 0 at the bottom.</summary>
    public class Texture2D : Texture
    {
        private readonly Color[] _pixels;

        public Texture2D(int width, int height, TextureFormat format, bool mipChain)
        {
            this.width = width;
            this.height = height;
            _pixels = new Color[width * height];
        }

        public void SetPixel(int x, int y, Color color) => _pixels[y * width + x] = color;
        public void SetPixels(Color[] colors) => Array.Copy(colors, _pixels, _pixels.Length);
        /// <summary>
        /// Does nothing, as the pixels only live in the array; Unity uploads them to the GPU. The
        /// format and mipChain arguments are likewise ignored.
        /// </summary>
        public void Apply() { }
    }

    /// <summary>
    /// The engine's part that the host drives: messages to behaviours by name, Invoke timers,
    /// input and time of the frame.
    /// </summary>
    public static class EngineLoop
    {
        private static readonly List<(MonoBehaviour target, string method, float due)> Scheduled = new List<(MonoBehaviour, string, float)>();

        /// <summary>Calls the behaviour's method of that name, public or not, if it has one.</summary>
        public static void Send(MonoBehaviour target, string message)
        {
            var method = target.GetType().GetMethod(message, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, Type.EmptyTypes, null);
            try { method?.Invoke(target, null); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        internal static void Schedule(MonoBehaviour target, string method, float due) => Scheduled.Add((target, method, due));

        /// <summary>Sets this frame's input and advances time; due Invoke calls run.</summary>
        public static void BeginFrame(float seconds, IEnumerable<KeyCode> down, IEnumerable<KeyCode> held, IEnumerable<KeyCode> up, float scroll = 0f)
        {
            Time.deltaTime = seconds;
            Time.time += seconds;
            Input.Down = new HashSet<KeyCode>(down);
            Input.Held = new HashSet<KeyCode>(held);
            Input.Up = new HashSet<KeyCode>(up);
            Input.mouseScrollDelta = new Vector2(0f, scroll);
            foreach (var call in Scheduled.Where(s => s.due <= Time.time).ToList())
            {
                Scheduled.Remove(call);
                if (call.target != null) Send(call.target, call.method);
            }
        }

        /// <summary>Sends the message to every live, enabled behaviour whose object is active.</summary>
        public static void Broadcast(string message)
        {
            foreach (var behaviour in Object.Live.OfType<MonoBehaviour>().ToList())
                if (behaviour != null && behaviour.enabled && behaviour.gameObject.activeInHierarchy)
                    Send(behaviour, message);
        }

        /// <summary>Destroys every live object and locks the cursor, for a fresh world.</summary>
        public static void Reset()
        {
            foreach (var obj in Object.Live.OfType<GameObject>().ToList()) Object.Destroy(obj);
            Object.Live.Clear();
            Scheduled.Clear();
            Cursor.visible = false;
            Cursor.lockState = CursorLockMode.Locked;
        }
    }
}
