// Stand-in for the engine's UI event data (UnityEngine.EventSystems): which button a pointer event is for.
namespace UnityEngine.EventSystems
{
    public class PointerEventData
    {
        public enum InputButton { Left = 0, Right = 1, Middle = 2 }

        public InputButton button { get; set; }
    }
}
