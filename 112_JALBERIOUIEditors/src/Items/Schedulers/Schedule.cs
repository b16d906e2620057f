/*
 * Presents scheduler data as read-only typed values. CSchedulerValues turns each row of a jagged
 * value array into a CEventValue paired with the struct field at the same index. Each CEventValue
 * exposes its row as fields through an EventValues list.
 */
using System;

using JALBERIO.Common.Types;
using JALBERIO.Common;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
    internal class CSchedulerValues : ReadOnlyList<IValue>
    {
        public CSchedulerValues(IStructType schedulerType, IValue[][] newValues)
        {
            // Row i uses schedulerType.Fields[i], so Fields needs at least as many entries as
            // newValues has rows.
            for (int i = 0; i < newValues.Length; i++)
                this.m_innerList.Add(new CEventValue(schedulerType.Fields[i], newValues[i]));
        }
    }

    internal class CEventValue : IStructValue, IStringConvertable
    {
        private IStructType structType;

        private IReadOnlyList<IValue> eventValues;
        public CEventValue(IType eventType, IValue[] eventValues)
        {
            // The cast throws InvalidCastException unless eventType is an IStructType.
            this.structType = (IStructType)eventType;
            this.eventValues = new EventValues(eventValues);
        }

        #region IValue Members

        public IStructType Type
        {
            get { return this.structType; }
        }

        public IReadOnlyList<IValue> Fields
        {
            get { return this.eventValues; }
        }

        /// <summary>
        /// The explicit interface form returns the same struct type, so both Type views agree.
        /// </summary>
        IType IValue.Type
        {
            get { return this.structType; }
        }

        public bool IsInvalid
        {
            get
            {
                return false;
            }
            set
            {
               
            }
        }

        public bool IsDefault
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region IStringConvertable Members

        public string Serialize()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        public float ToSingle()
        {
            throw new Exception("The method or operation is not implemented.");
        }

        #endregion
    }
    internal class EventValues : ReadOnlyList<IValue>
    {
        public EventValues(IValue[] values)
            : base(values)
        {
        }
    }
}
