/*
 * Keeps one compiled hex StringBuilder per table type. The table compilers store their output
 * here, and the display compiler reads it back to assemble the final stream. Setting a type again
 * replaces the earlier builder.
 */
using System.Collections.Generic;
using System.Text;
using JALBERIO.Common.Displays.Compilers;

namespace JALBERIO.FX.Compilers.Displays
{
    internal class DisplayApplicationDB
    {
        #region Class Members

        private Dictionary<eDBTableType, StringBuilder> _tables;

        #endregion

        #region Constructor

        internal DisplayApplicationDB()
        {
            _tables = new Dictionary<eDBTableType, StringBuilder>();
        }

        #endregion

        #region Public Members

        internal void SetTable(eDBTableType type, StringBuilder tableStream)
        {
            if (_tables.ContainsKey(type))
            {
                _tables.Remove(type);
            }
            _tables.Add(type, tableStream);
        }

        /// <summary>
        /// A type that was never set yields a fresh empty builder, so callers see zero length
        /// rather than null.
        /// </summary>
        internal StringBuilder GetTable(eDBTableType type)
        {
            StringBuilder sb = null;
            _tables.TryGetValue(type, out sb);

            if (sb == null)
            {
                // this shouldn't have happened, but it did
                sb = new StringBuilder();
            }
            return sb;
        }

        #endregion
    }
}
