/*
 * Keeps a running total of every double passed to Visit, readable at any time through Sum.
 */
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Utilities.GenericsDataStructures.Visitors;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine
{
	public sealed class DoubleSumVisitor : IVisitor<double>
	{
		private double sum;

		public DoubleSumVisitor()
		{

		}

		#region IVisitor<double> Members

		public void Visit(double obj)
		{
			this.sum += obj;
		}

		public bool HasCompleted
		{
			get
			{
				// Always false, so this visitor never signals that it is done.
				return false; 
			}
		}

		public double Sum
		{
			get { return sum; }
		}

		#endregion
	}
}
