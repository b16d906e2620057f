/*
 * Shows an event-info editor above a grid of the selected event's states. When the inner editor
 * reports a new selection, the grid is rebound to that event's statuses and their texts are cut to
 * a length taken from the display. SetContents must run first, since it sets those lengths and the
 * grid's Tag. HasErrors combines grid cell errors with the inner editor's errors.
 */
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Events;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Events;

namespace JALBERIO.FX.Displays.UI.Controls
{
	[ExcludeFromCodeCoverage]
	public partial class EventsEditor : UserControl, IEventsEditor, IEditor, ISupportInitialize
	{
		GenericSet<IApplicationLogicEvent> mEvents;
		int                                m_StateLength;
		int                                m_TextLength;

		public EventsEditor() { InitializeComponent(); }

		public void SetContents(GenericSet<IApplicationLogicEvent> events,
								GenericSet<ILevel>                 passwordLevels,
								IDisplay                           display) {
			mEvents          = events;
			m_TextLength     = display.EventsInfo.MaxTextLength;
			m_StateLength    = display.EventsInfo.MaxEventStateTextLength;
			// The selection handler later changes MaxLength on this Tag object to suit each
			// event's display mode.
			dgvStates.Tag    = new DisplayTextboxDto(display.CharactersInfo, m_TextLength);
			eventsInfoEditor.SetContent(events, passwordLevels, display);
		}

		public void SyncronizeAccountLevels() { eventsInfoEditor.SyncronizeAccountLevels(); }

		public bool HasErrors {
			get {
				bool c = false;
				foreach (DataGridViewRow row in dgvStates.Rows) {
					// Only the second column, the displayed text, is checked for error text.
					if (!String.IsNullOrEmpty(row.Cells[1].ErrorText)) {
						c = true;
						break;
					}
				}

				c = c || eventsInfoEditor.HasErrors;
				return c;
			}
		}

		#region ISupportInitialize Members

		public void BeginInit() { }

		public void EndInit() { }

		#endregion

		private class EditableItem
		{
			ILogicEventState                            mEventState;
			IApplicationEventStatus mStatus;

			public EditableItem(ILogicEventState         eventState,
								IApplicationEventStatus status) {
				mEventState = eventState;
				mStatus     = status;
			}

			public String Name {
				// Joins the state value and its name, e.g. value 2 and "Open" give "2,Open".
				get { return mEventState.Value + "," + mEventState.DisplayName; }
			}

			public String DisplayName {
				get { return mStatus.Text; }
				// Grid edits write straight into the status object.
				set { mStatus.Text = value; }
			}
		}

		class EditableItems : BindingList<EditableItem>
		{
			IApplicationLogicEvent mEvent;

			public EditableItems(IApplicationLogicEvent logicEvent) {
				mEvent = logicEvent;
				foreach (var s in logicEvent.Statuses) {
					var v = (IApplicationEventStatus) s;
					// Each status is matched to the related state whose Value equals its Id. If no
					// state matches, the exception stops the grid from binding.
					var x = GetRelatedEvent(v.Id);
					Add(new EditableItem(x, v));
				}
			}

			ILogicEventState GetRelatedEvent(int id) {
				foreach (var x in mEvent.RelatedEvent.States)
					if (x.Value == id)
						return x;
				var m =
					String.Format("Event {0} misses a state with value {1}",
								  mEvent.RelatedEvent.Name,
								  id);
				throw new InvalidProgramException(m);
			}
		}

		void eventsInfoEditor_SelectedEventChanged(object                   sender,
												   EventsInfoEditor.SelectedEventArgs e) {
			var lt =
				new EditableItems(e.Event);

			dgvStates.DataSource = lt;
			// A zero text length skips trimming altogether. In StateName mode the state length is
			// used instead, and a non-positive value returns after binding.
			if (m_TextLength > 0) {
				var len = m_TextLength;
				if (e.Event.VisualizationModality == EventsDisplayMode.StateName)
					len = m_StateLength;
				if (len <= 0)
					return;
				var t = dgvStates.Tag as DisplayTextboxDto;
				if (t != null)
					t.MaxLength = len;
				foreach (DataGridViewRow x in dgvStates.Rows) {
					var s = Convert.ToString(x.Cells[1].Value);
					// With len 8, "Temperature high" becomes "Temperat".
					if (s.Length > len)
						x.Cells[1].Value = s.Substring(0, len);
				}
			}
		}
	}
}
