// Stand-in for the C5 collections library (not served here): the circular queue that the desktop
// client declares, as a queue that starts with the given capacity.
using System.Collections.Generic;

namespace C5
{
    public class CircularQueue<T> : Queue<T>
    {
        public CircularQueue(int capacity) : base(capacity)
        {
        }
    }
}
