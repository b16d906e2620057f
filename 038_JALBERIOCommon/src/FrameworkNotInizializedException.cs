/*
 * ApplicationException subtype whose two constructors pass a message, and optionally an inner
 * exception, unchanged to the base class.
 */
using System;

namespace JALBERIO.Common
{
	public class FrameworkNotInizializedException: ApplicationException
	{
		public FrameworkNotInizializedException ( string message ) : base ( message )
		{
		}

		public FrameworkNotInizializedException ( string message, Exception e ) : base ( message, e )
		{
		}
	}
}
