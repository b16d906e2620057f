/*
 * Checks contract conditions: Require, Ensure, Invariant and Assert each pass a prefixed message
 * to Fail, which returns when the condition is true and otherwise throws DesignByContractException
 * or, while UseAssertions is set, reports through Trace.Assert and lets the caller continue.
 */
using System;
using System.Diagnostics;

namespace JALBERIO.Utilities.DesignByContract
{
    /// <summary>
    /// Design-by-contract checks. A failed check throws DesignByContractException, or, while
    /// UseAssertions is set, goes to Trace.Assert and execution continues.
    /// </summary>
    public static class Check
    {
        /// <summary>
        /// Static, so the setting applies to every caller in the application domain; false by
        /// default, so failed checks throw.
        /// </summary>
        private static bool m_useAssertions = false;

        public static bool UseAssertions
        {
            get { return m_useAssertions; }
            set { m_useAssertions = value; }
        }

        public static void Require(bool assertion)
        {
            Fail(assertion, "Precondition failed.");
        }

        public static void Ensure(bool assertion)
        {
            Fail(assertion, "Postcondition failed.");
        }

        public static void Invariant(bool assertion)
        {
            Fail(assertion, "Invariant failed.");
        }

        public static void Assert(bool assertion, string message)
        {
            Fail(assertion, "Assertion failed: " + message);
        }

        private static void Fail(bool assertion, string message)
        {
            if (assertion)
                return;

            // Trace.Assert reports the failed condition and returns, so code after a failed check
            // still runs in this mode.
            if (m_useAssertions)
                Trace.Assert(false, message);
            else
                throw new DesignByContractException(message);
        }
    }

    /// <summary>
    /// A contract check of Check failed.
    /// </summary>
    [Serializable]
    public class DesignByContractException : ApplicationException
    {
        public DesignByContractException(string message)
            : base(message)
        {
        }
    }
}
