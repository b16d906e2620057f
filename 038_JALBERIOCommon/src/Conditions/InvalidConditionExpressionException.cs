/*
 * Exception type derived from ApplicationException, built from either a message alone or a message
 * plus the exception that caused it.
 */
using System;
using JALBERIO.Common.Conditions;
namespace JALBERIO.Common.Conditions
{
	public class InvalidConditionExpressionException : System.ApplicationException 
	{
		public InvalidConditionExpressionException (string message) : base(message)
		{
		}

		public InvalidConditionExpressionException(string message, System.Exception innerException) : base(message, innerException)
		{
		}
	}
}
