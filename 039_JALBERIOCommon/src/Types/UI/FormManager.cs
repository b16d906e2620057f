using System;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types.Signals;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types.UI
{
    /// <summary>
    /// Gives the editor dialog that fits an item's type.
    /// </summary>
    public class FormManager
    {
        /// <summary>
        /// Analog and digital signals, numeric and enumerated types have an editor; any other type
        /// throws TypesException.
        /// </summary>
        public static IFormEditor GetEditor(MeasureSystem system, IItem item)
        {
            IFormEditor editor;
            IType type = item.Type;

            if (type is AnalogType)
                editor = new FrmAnalog(item);
            else if (type is DigitalType)
                editor = new FrmDigital(item);
            else if (type is INumericType)
                editor = new FrmNumeric(item);
            else if (type is IEnumType)
                editor = new FrmEnum(item);
            else
                throw new TypesException("No editor for the type " + type.Name + ".");

            editor.UnitsSystem = system;
            return editor;
        }

        /// <summary>
        /// Edits a value that belongs to no item.
        /// </summary>
        public static IFormEditor GetEditor(MeasureSystem system, IType type, IValue value)
        {
            Item item = new Item(type, "");
            item.Value = value;
            return GetEditor(system, item);
        }
    }
}
