/*
 * Exposes the enum states of one field of an NLXType, addressed by an index path, as a read-only
 * indexed and enumerable collection. Count and the indexer query the root type each time, so
 * nothing is cached.
 */
namespace JALBERIO.Network.LON.LoomWrapper
{
	using System.Collections;

	internal class NLXEnumStateCollection : JALBERIO.Network.IEnumStateCollection
	{
		NLXType _rootType;
		int[] _indexes;

		public NLXEnumStateCollection(NLXType rootType, int[] indexes)
		{
			_rootType = rootType;
			_indexes = indexes;
		}

		public int Count
		{
			get
			{
				return _rootType.getEnumFieldCount(_indexes);
			}
		}

		public JALBERIO.Network.IEnumState this[int index]
		{
			get
			{
				return _rootType._nlxSynchroValue.getEnumFieldState(_indexes, index);
			}
		}
		
		public System.Collections.IEnumerator GetEnumerator()
		{
			return new StatesEnumerator(this);
		}
	
		public class StatesEnumerator : IEnumerator
		{
			int _currentIndex;
			NLXEnumStateCollection _container;
			public StatesEnumerator(NLXEnumStateCollection container)
			{
				_container = container;
				Reset();
			}
			public void Reset()
			{
				_currentIndex = -1;
			}

			public object Current
			{
				get
				{
					return _container[_currentIndex];
				}
			}
		
			public bool MoveNext()
			{
				// Starts at -1 after Reset, so the first MoveNext moves to 0. With Count 3 it
				// returns true three times and then false, and Count is re-read on every step.
				if( _currentIndex < _container.Count - 1)
				{
					_currentIndex++;
					return true;
				}
				return false;
			}
		}
	}
}
