using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace JALBERIO.Utilities.Cloning
{
    /// <summary>
    /// Holds a reference that CloningUtility does not copy: the clone of the owner refers to the
    /// same object. Serialized any other way, the reference is lost.
    /// </summary>
    [Serializable]
    public class CloneByRefWrapper<T> : ISerializable
    {
        private T m_object;

        public CloneByRefWrapper()
        {
        }

        protected CloneByRefWrapper(SerializationInfo info, StreamingContext context)
        {
            int index = info.GetInt32("Index");
            List<object> references = context.Context as List<object>;
            if (index >= 0 && references != null)
            {
                m_object = (T)references[index];
            }
        }

        public T Object
        {
            get { return m_object; }
            set { m_object = value; }
        }

        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            int index = -1;
            List<object> references = context.Context as List<object>;
            if (references != null && m_object != null)
            {
                index = references.Count;
                references.Add(m_object);
            }
            info.AddValue("Index", index);
        }
    }
}
