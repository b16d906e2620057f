/*
 * Builds the editor form for one item, choosing the form from the editing kind declared in the
 * item's type info. Numeric, structure and analog-signal forms also get the caller's unit system,
 * and numeric forms may have their limits narrowed by values the item itself supplies. A kind with
 * no case here returns null, while Unknown throws.
 */
namespace JALBERIO.UI.Editors
{
    using JALBERIO.Common.Items;
    using JALBERIO.Common.Signals;
    using JALBERIO.Common.Types;
    using JALBERIO.UI.Editors.Items;
    using JALBERIO.UI.Editors.Signals;

    public class EditorFactory : IEditorfactory
    {
        public IItemEditor CreateEditor(JALBERIO.Common.UoM.eMeasureSystem unitSystem, IItem item)
        {
            var type = item.Type;
            IItemEditor editor = null;

            switch (item.Type.TypeInfo.EditingType)
            {
                case eEditingType.Numeric:
                case eEditingType.NumberValue:
                    {
                        // The `as` casts give null instead of throwing when the type or value is
                        // of another kind, so the form may receive null arguments.
                        var wk = new FrmNumeric(item.Name, item.Type as INumericType, item.Value as INumericValue);
                        wk.UnitsSystem = unitSystem;
                        editor = wk;

                        // override min/max limits if unit dependent values can be obtained by device item
                        var dep = item as IUnitDependentAttribute;
                        if (dep != null)
                        {
                            var values = dep.GetUnitDependentValues(item.Type.NumericID);
                            // When the item returns null for this numeric ID, the form keeps the
                            // limits it took from the type.
                            if (values != null)
                            {
                                wk.ForceRange(values.MinValue, values.MaxValue);
                            }
                        }
                    }
                    break;
                case eEditingType.IPAddress:
                    editor = new JALBERIO.Common.Types.UI.FrmIPAddress(item);
                    break;
                case eEditingType.Enum:
                    editor = new JALBERIO.Common.Types.UI.FrmEnum(item);
                    break;
                case eEditingType.Textual:
                    editor = new FrmText(item.Name, item.Type as ITextType, item.Value as ITextValue);
                    break;
                case eEditingType.Bitfield:
                    editor = new FrmBitfield(item.Name, item.Type as INumericType, item.Value as INumericValue);
                    break;
                // These three kinds share one form, which is built from the item viewed as a
                // structure item.
                case eEditingType.GenericStruct:
                case eEditingType.TimeStateAndTimerValue:
                case eEditingType._PID:
                    {
                        var wk = new FrmStructItem(item as IStructItem);
                        wk.UnitsSystem = unitSystem;
                        editor = wk;
                    }
                    break;
                case eEditingType.Scheduler:
                case eEditingType.NumberTextStates:
                    editor = new FrmSchedulerEditor(item as IStructItem);
                    break;
                case eEditingType.Signal:
                    // A digital channel gets a form built from the whole item; every other channel
                    // type is edited as an analog numeric value in the caller's unit system.
                    if ((type as ISignalType).ChannelType == JALBERIO.Common.Devices.eChannelType.Digital)
                    {
                        editor = new JALBERIO.Common.Types.UI.FrmDigital(item);
                    }
                    else
                    {
                        var wk = new FrmAnalog(item.Name, item.Type as INumericType, item.Value as INumericValue);
                        wk.UnitsSystem = unitSystem;
                        editor = wk;
                    }
                    break;
                // Unknown is rejected with an exception, whereas kinds not listed in the switch
                // leave the editor null.
                case eEditingType.Unknown:
                    throw new System.ArgumentException("Unknown item type");
            }

            return editor;
        }
    }
}
