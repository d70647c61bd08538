namespace Rectangulator
{
    /// <summary>
    /// A polygon corner, or a corner of a piece of a solution.
    /// </summary>
    public class Point
    {
        public float _x;
        public float _y;

        public Point(float x, float y)
        {
            _x = x;
            _y = y;
        }
    }
}
