/*
 * The constructor runs the parameterless constructor first, then keeps the logger manager that
 * both menu handlers forward to.
 */
using System;

using JALBERIO.FXCommProBacNet.UI.Application.Logger;

namespace JALBERIO.FXCommProBacNet.UI.Application.ContextMenu
{
	internal partial class LoggerContextMenu
	{
		private UILoggerManager _loggerManager;

		public LoggerContextMenu(UILoggerManager loggerManager) : this()
		{
			_loggerManager = loggerManager;
		}

		private void SaveLogger(object sender, EventArgs e)
		{
			_loggerManager.UISaveLoggerContent();
		}

		private void ClearLogger(object sender, EventArgs e)
		{
			_loggerManager.ClearLogger();
		}
	}
}
