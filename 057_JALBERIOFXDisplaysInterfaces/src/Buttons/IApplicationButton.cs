using System;
using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Accounts;

namespace JALBERIO.FX.Displays.Interfaces.Buttons
{
	/// <summary>
	/// A button used at application level.
	/// </summary>
	public interface IApplicationButton : IComparable
	{
		/// <summary>
		/// Autorepeat and PasswordLevel are only meaningful when AllowsAutorepeat or
		/// AllowsPasswordProtection is true.
		/// </summary>
		bool Autorepeat { get; set; }

		ILevel PasswordLevel { get; set; }

		/// <summary>
		/// Gets or sets the tasks' collection to be executed on press action.
		/// </summary>
		GenericSet<IApplicationTask> TaskOnPress { get; set; }

		/// <summary>
		/// Gets or sets the tasks' collection to be executed on release action.
		/// </summary>
		GenericSet<IApplicationTask> TaskOnRelease { get; set; }

		/// <summary>
		/// The physical buttons that trigger this application button; more than one makes a
		/// multiple button.
		/// </summary>
		GenericSet<IButton> Buttons { get; set; }

		string Id { get; }

		string Name { get; }

		string IconId { get; }

		bool AllowsPasswordProtection { get; }

		bool AllowsAutorepeat { get; }

		/// <summary>
		/// CanBeRemoved and IsEditable protect buttons that the application must keep.
		/// </summary>
		bool CanBeRemoved { get; }

        bool IsEditable { get; }

        bool IsMultipleButton { get; }
    }
}
