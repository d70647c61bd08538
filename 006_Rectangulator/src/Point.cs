namespace Rectangulator
{
    /// <summary>
    /// A polygon corner, or a corner of a piece of a solution.
    /// </summary>
    public class Point
    {
        internal float _x;
        internal float _y;

        public Point(float x, float y)
        {
            _x = x;
            _y = y;
        }
    }
}
