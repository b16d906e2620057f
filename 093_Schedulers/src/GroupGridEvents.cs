/*
 * Extension overloads that let the group grid accept this namespace's SchedEventCollection. Each
 * one copies the events into the editors' collection type and then calls the grid's own method of
 * the same name.
 */
using Editors = JALBERIO.UI.Editors.Items.Schedulers;

namespace JALBERIO.FX.UI.Schedulers
{
	/// <summary>
	/// The editors' day-group grid reads the editors' events; these schedulers hand it their own.
	/// </summary>
	internal static class GroupGridEvents
	{
		internal static int GetEventStartingAtMidnight(this GroupGrid grid, int gr, SchedEventCollection sec)
		{
			// Because the argument is now the editors' collection type, this call binds to the
			// grid's own method and not back to this extension.
			return grid.GetEventStartingAtMidnight(gr, ToEditors(sec));
		}

		internal static int GetEventEndingAtMidnight(this GroupGrid grid, int gr, SchedEventCollection sec)
		{
			return grid.GetEventEndingAtMidnight(gr, ToEditors(sec));
		}

		static Editors.SchedEventCollection ToEditors(SchedEventCollection sec)
		{
			// A new collection is built on every call. Each event is copied with its begin, end,
			// value, day ids and group.
			Editors.SchedEventCollection events = new Editors.SchedEventCollection();
			foreach (SchedEvent ev in sec)
				events.Add(new Editors.SchedEvent(ev.dateBegin, ev.dateEnd, ev.Value, ev.IdArray, ev.Group));
			return events;
		}
	}
}
