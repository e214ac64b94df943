/*
 * A short message at the top of the screen, drawn until its time runs out. A new message replaces
 * the one shown.
 */
using UnityEngine;

namespace SmartSort
{
    internal static class Toast
    {
        private static string _text;
        private static float _until;
        private static GUIStyle _style;

        public static void Show(string text, float seconds)
        {
            _text = text;
            _until = Time.unscaledTime + seconds;
        }

        /// <summary>Called from OnGUI.</summary>
        public static void Draw()
        {
            if (_text == null || Time.unscaledTime >= _until)
                return;
            if (_style == null)
                _style = new GUIStyle(GUI.skin.label) { fontSize = 15, fontStyle = FontStyle.Bold, alignment = TextAnchor.MiddleCenter, normal = { textColor = new Color(0.9f, 0.76f, 0.42f) } };
            GUI.Label(new Rect((Screen.width - 400f) * 0.5f, 60f, 400f, 30f), _text, _style);
        }
    }
}
