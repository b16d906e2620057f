using System;

using JALBERIO.Common.Types;
using JALBERIO.Common.Exceptions;
using System.Windows.Forms;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Raised with the item and its new value after the value changes.
    /// </summary>
    public delegate void ValueChangedHandler(IItem sender, IValue newValue);

    /// <summary>
    /// Basic IItem interface
    /// </summary>
    public interface IItem : IOverridableItem
    {
        /// <summary>
        /// The name associated to the IItem
        /// </summary>
        /// <remarks>Cannot be null</remarks>
        string Name { get; set; }

        /// <summary>
        /// Determines whether the name of this item is editable or not
        /// </summary>
        bool EditableName { get; }

        /// <summary>
        /// Value of IItem
        /// </summary>
        IValue Value { get; set; }

        /// <summary>
        /// Indicates if the IItem value can be overridden by a end user or not
        /// </summary>
        bool ReadOnly { get; set; }

        /// <summary>
        /// Gets or Sets the Type of this IItem
        /// </summary>
        IType Type { get; set; }

        /// <summary>
        /// When set to true, type cannot be changed unless the parent item's TypeOverride is set to null
        /// </summary>
        bool FixedType { get; }

        /// <summary>
        /// The unique Item Key in the application, used for export
        /// </summary>
        string Key { get; set; }

        /// <summary>
        /// Sets the value to invalid.
        /// </summary>
        void ResetToInvalid();
        /// <summary>
        /// Sets the value back to its default.
        /// </summary>
        void ResetToDefault();

        /// <summary>
        /// Raised whenever Value changes.
        /// </summary>
        event ValueChangedHandler ValueChanged;

    }

    /// <summary>
    /// Basic item value editor
    /// </summary>
    public interface IItemEditor
    {
        /// <summary>
        /// New value after dialog closure
        /// </summary>
        IValue Value { get; }

        /// <summary>
        /// Called to show the dialog
        /// </summary>
        void ShowEditor();

        /// <summary>
        /// Result of dialog after close
        /// </summary>
        DialogResult DialogResult { get; }

        /// <summary>
        /// Parent control
        /// </summary>
        System.Windows.Forms.Control ControlOwner { get; set; }

        /// <summary>
        /// FormStartPosition
        /// </summary>
        FormStartPosition StartPos { get; set; } 

    }
}
