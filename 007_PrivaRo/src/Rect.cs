namespace PrivaRo
{
    /// <summary>The managed form of the native tagRECT the renderer passes.</summary>
    public struct Rect
    {
        public int Left;
        public int Top;
        public int Right;
        public int Bottom;
    }
}
