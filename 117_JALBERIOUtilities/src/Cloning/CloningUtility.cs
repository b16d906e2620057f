using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace JALBERIO.Utilities.Cloning
{
    /// <summary>
    /// Deep copies through binary serialization. Objects held in a CloneByRefWrapper are not
    /// copied: the copy refers to the same object.
    /// </summary>
    public static class CloningUtility
    {
        /// <summary>
        /// A serialized object graph together with the objects its CloneByRefWrappers refer to.
        /// </summary>
        private class ReferenceStream : MemoryStream
        {
            internal readonly List<object> References = new List<object>();
        }

        public static T Clone<T>(T obj)
        {
            using (Stream stream = Serialize(obj))
            {
                return (T)Deserialize(stream);
            }
        }

        /// <summary>
        /// The stream can be deserialized any number of times, each time giving a new copy.
        /// </summary>
        public static Stream Serialize(object obj)
        {
            ReferenceStream stream = new ReferenceStream();
            CreateFormatter(stream.References).Serialize(stream, obj);
            stream.Position = 0;
            return stream;
        }

        public static object Deserialize(Stream stream)
        {
            ReferenceStream refStream = stream as ReferenceStream;
            stream.Position = 0;
            return CreateFormatter(refStream != null ? refStream.References : null).Deserialize(stream);
        }

        /// <summary>
        /// Clone of one element of a collection: its own Clone for an ICloneable, the value itself
        /// for a value type.
        /// </summary>
        internal static T CloneItem<T>(T item)
        {
            ICloneable cloneable = item as ICloneable;
            if (cloneable != null)
                return (T)cloneable.Clone();
            if (item == null || item.GetType().IsValueType)
                return item;
            throw new InvalidOperationException("The objects contained in this collection have to be cloneable");
        }

        private static BinaryFormatter CreateFormatter(List<object> references)
        {
            return new BinaryFormatter(null, new StreamingContext(StreamingContextStates.Clone, references));
        }
    }
}
