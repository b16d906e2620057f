/*
 * Tags a class with a SchedulerModel that is parsed from a string.
 */
using System;

namespace JALBERIO.Skin.Core
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class SchedulerTypeAttribute : Attribute
    {
        private SchedulerModel mModel;

        public SchedulerTypeAttribute(string schedulerModel)
        {
            // Parsing ignores case, and any string Enum.Parse rejects, including null, becomes
            // Unknown instead of throwing.
            try
            {
                mModel = (SchedulerModel)Enum.Parse(typeof(SchedulerModel), schedulerModel, true);
            }
            catch
            {
                mModel = SchedulerModel.Unknown;
            }
        }

        public SchedulerModel Model { get { return mModel; } }
    }
}
