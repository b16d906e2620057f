/*
 * Defines two exceptions derived from ApplicationException, one for worker errors and one for
 * procedure errors. In both, the two-argument constructor hands only the message to the base
 * class, so the source string is not stored.
 */
using System;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// worker exceptions class
    /// </summary>
    public class WorkerException : ApplicationException
    {
        public WorkerException(string message) : base( message ) 
        {
        }

        public WorkerException(string source, string message)
            : base( message )
        {
        }
    }

    /// <summary>
    /// procedure exceptions class
    /// </summary>
    public class ProcedureException : ApplicationException
    {
        public ProcedureException(string message) : base( message ) 
        {
        }

        public ProcedureException(string source, string message)
            : base( message )
        {
        }
    }
}
