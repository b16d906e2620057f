/*
 * Static helpers that walk connection chains upstream. One follows chained inputs to the first
 * source that is not an input. The other finds the output of a native object that feeds an item,
 * passing through outputs of macro objects on the way.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Common
{
    public class Connector
    {
        /// <summary>
        /// Returns the source as soon as it is not an input, which includes null when an input has
        /// no source.
        /// </summary>
        public static IApplicationItem GetRootSource(IInput inp)
        {
            IApplicationItem oApplicationItem = null;
            ISource oSource = (inp as ITarget).Source;
            if (oSource is IInput)
            {
                IInput oInput = (IInput)oSource;
                return GetRootSource(oInput);
            }
            else
            {
                oApplicationItem = (IApplicationItem)oSource;
            }
            return oApplicationItem;
        }
        /// <summary>
        /// A field output is judged by its root's container, but a native container returns the
        /// field itself. A macro container follows the root's source further upstream. Reaching an
        /// input throws, while a container of any other kind, or an unconnected item, gives null.
        /// </summary>
        public static IOutput GetOutputSource(ITarget item)
        {
            if(item is IOutput)
            {
                IOutput oOutput = (IOutput)item;
                IOutput ooOutput;
                if (oOutput.IsFieldItem)
                {
                    ooOutput = (IOutput)oOutput.RetrieveRoot();
                }
                else
                {
                    ooOutput = oOutput;
                }
                JALBERIO.Common.Objects.IAppObject containerObj = ooOutput.ContainerObject;
                if (containerObj is JALBERIO.Common.Objects.INativeObject)
                {
                    return oOutput;
                }
                else if (containerObj is JALBERIO.Common.Objects.IMacroObject)
                {
                    ITarget oTarget = ooOutput as ITarget;
                    if (oTarget.Source == null)
                    {
                        return null;
                    }
                    return GetOutputSource(oTarget.Source as ITarget);
                }
            }
            else if(item is IInput)
            {
                throw new Exception("GetOutputSource: input not managed");
            }
            else
            {
                IOutput oOutputSource = (IOutput)item.Source;
                if (oOutputSource != null)
                {
                    return GetOutputSource(oOutputSource as ITarget);
                }
            }
            return null;
        }

    }
}
