/*
 * Holds one state value of any type that can be read and replaced; it starts as the type's default
 * value.
 */
namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    public class Memento<TState>
    {
        private TState m_CurrentState;

        public Memento()
        {

        }

        public TState CurrentState
        {
            get { return m_CurrentState; }

            set
            {
                m_CurrentState = value;
            }
        }
    }
}
