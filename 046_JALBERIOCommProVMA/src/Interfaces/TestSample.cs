/*
 * One point of a box flow test, holding position and flow as mutable floats. The constructor takes
 * position first and flow second.
 */
namespace JALBERIO.CommPro.VMA.Interfaces
{
    /// <summary>
    /// Classe di sample per l'HostCommPro
    /// </summary>
    public class TestSample
    {
        private float _flow;
        private float _position;

        public TestSample(float p, float f)
        {
            _flow = f;
            _position = p;
        }

        public float Position
        {
            get { return _position; }
            set { _position = value; }
        }

        public float Flow
        {
            get { return _flow; }
            set { _flow = value; }
        }
    }
}
