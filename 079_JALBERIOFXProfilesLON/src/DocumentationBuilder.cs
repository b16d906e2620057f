/*
 * Generates a Word document that describes a LON profile: a "LON View" banner, then a table of
 * network variables and a table of configuration parameters, each listing only the items flagged
 * as on the network. The constructor stores the profile, the target file name and the measure
 * system, and Write does all the work in one pass. It starts a WordApplication, builds each table
 * cell by cell, saves the document and then shuts Word down. For numeric types, the unit label
 * comes from the units table entry for the chosen measure system. A progress bar moves through
 * fixed steps and per-item increments while the wait cursor is kept showing.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.FX.WordComponent;
using JALBERIO.Common.Network.LON;
using System.Drawing;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Profiles.LON {
	public class DocumentationBuilder {
		private LONProfile _profile;
		private MeasureSystem _measureSystem;
		private string _fileName = "";
		/// <summary>
		/// Header texts for the network variable table; its eight entries line up with the eight
		/// columns and widths set in Write.
		/// </summary>
		private string[] _titleNV = new string[] { "Name", "Direction", "SNVT Type", "Unit of measure", "COV apply to NVO", "RCVHRTBT apply to NVI", "Index", "SISD" };
		/// <summary>
		/// Header texts for the configuration parameter table; its six entries line up with the six
		/// columns created for it.
		/// </summary>
		private string[] _titleCP = new string[] { "Name", "Default value", "SNVT Type", "Unit of measure", "Index", "SISD" };

		/// <summary>
		/// Utility.AssignResourceIndex runs on the profile before any field is stored, so it takes
		/// effect even if Write is never called.
		/// </summary>
		public DocumentationBuilder(LONProfile profile, string filename, MeasureSystem measureSystem) {
			Utility.AssignResourceIndex( profile );
			this._fileName = filename;
			this._profile = profile;
			this._measureSystem = measureSystem;
		}

		/// <summary>
		/// Returns true once the document is written; failures surface as exceptions rather than a
		/// false result. Both argument checks run before Word is started.
		/// </summary>
		public bool Write() {
			LONNetworkFactory factory = new LONNetworkFactory( _measureSystem );

			if( string.IsNullOrEmpty( this._fileName ) )
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.FilenameEmpty );

			if( this._profile == null )
				throw new LONProfileException( LONProfileException.eLONProfileExceptionType.FilenameEmpty );

			// The previous cursor is kept here and restored after the finally block, on the path
			// that returns true.
			Cursor cResult = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			WordDocument doc = null;
			WordApplication app = null;
			try {
				int row;
				Cursor.Current = Cursors.WaitCursor;
				app = new WordApplication();
				app.ShowProgressBar();
				app.SetPercentage( 2 );
				Cursor.Current = Cursors.WaitCursor;
				doc = app.CreateDocument( this._fileName );
				Cursor.Current = Cursors.WaitCursor;

				// A single-cell table serves as the centered, light gray "LON View" banner.
				WordTable table = app.CreateTable( 1, 1 );
				doc.FontBold = Convert.ToInt32( true );
				WordCell cell = table.Cell( 1, 1 );
				cell.Range.Alignment = WdAlignment.Center;
				cell.Range.BaselineAlignment = WdBaselineAlignment.Center;
				cell.Range.Text = "LON View";
				cell.BackgroundColor = Color.LightGray;
				Cursor.Current = Cursors.WaitCursor;
				doc.InsertNewLine();
				app.SetPercentage( 4 );
				doc.FontSize = 8;
				doc.FontBold = Convert.ToInt32( true );
				doc.InsertText( "Network Variables:" );

				Cursor.Current = Cursors.WaitCursor;
				doc.InsertNewLine( );
				doc.InsertNewLine();
				table = app.CreateTable( 1, 8 );

				// Column widths follow the order of _titleNV: name, direction, type, unit, COV,
				// heartbeat, index, self-documentation.
				table.SetColumWidth( 1, 120f );
				table.SetColumWidth( 2, 50f );
				table.SetColumWidth( 3, 70f );
				table.SetColumWidth( 4, 35f );
				table.SetColumWidth( 5, 50f );
				table.SetColumWidth( 6, 50f );
				table.SetColumWidth( 7, 50f );
				table.SetColumWidth( 8, 40f );

				int i;
				Cursor.Current = Cursors.WaitCursor;
				app.SetPercentage( 6 );
				row = 1;
				for( i = 0; i < _titleNV.Length; i++ ) {
					cell = table.Cell( row, i + 1 );
					cell.Range.Alignment = WdAlignment.Center;
					cell.Range.BaselineAlignment = WdBaselineAlignment.Center;
					cell.Range.Text = _titleNV[i];
					cell.BackgroundColor = Color.LightGray;
					Cursor.Current = Cursors.WaitCursor;
				}
				app.SetPercentage( 10 );
				// A second row is added with a white background, and the document font is set to
				// 8-point regular. The row counter always holds the index of the last row added,
				// so the following Cell calls address it.
				table.InsertRow();
				row += 1;
				for( i = 0; i < _titleNV.Length; i++ ) {
					cell = table.Cell( row, i + 1 );
					cell.BackgroundColor = Color.White;
					doc.FontSize = 8;
					doc.FontBold = Convert.ToInt32( false );
					Cursor.Current = Cursors.WaitCursor;
				}

				int iAcPercentage = 10;

				// Network variables share 40 percent of the progress bar in equal steps. With 3
				// items, the step is 40/4 = 10, so the bar moves 10, 20, 30, 40. With no items,
				// val is 40 but the loop never runs.
				double val;
				if( _profile.NVItems.Count > 0 )
					val = (double)( 40f / ( _profile.NVItems.Count + 1 ) );
				else
					val = 40;

				for( i = 0; i < _profile.NVItems.Count; i++ ) {
					// Items that are not on the network get no row, but they still advance the
					// progress bar below.
					if( ( (LONNetworkNV)_profile.NVItems[i] ).OnTheNetwork ) {
						table.InsertRow();
						row += 1;
						cell = table.Cell( row, 1 );
						cell.Range.Alignment = WdAlignment.Left;

						cell.Range.Text = ( (ILONNetworkItem)_profile.NVItems[i] ).Name;

						cell = table.Cell( row, 2 );
						cell.Range.Alignment = WdAlignment.Left;

						cell.Range.Text = ( (ILONNetworkItem)_profile.NVItems[i] ).Direction == eDirection.Input ? "Input" : "Output";

						cell = table.Cell( row, 3 );
						cell.Range.Alignment = WdAlignment.Left;

						cell.Range.Text = ( (ILONNetworkItem)_profile.NVItems[i] ).Type.ToString( );

						// The unit column is filled only for numeric types, and non-numeric types
						// leave column 4 empty. The label is looked up by casting the measure
						// system to eMeasureSystem.
						if( ( (ILONNetworkItem)_profile.NVItems[i] ).Type != null && ( (ILONNetworkItem)_profile.NVItems[i] ).Type is INumericType ) {
							cell = table.Cell( row, 4 );
							cell.Range.Alignment = WdAlignment.Center;

							INumericType nt = (INumericType)( (ILONNetworkItem)_profile.NVItems[i] ).Type;
							cell.Range.Text = nt.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;
						}

						// The COV column is filled only for outputs and the heartbeat column only
						// for inputs, so each row leaves one of the two empty.
						if( ( (ILONNetworkItem)_profile.NVItems[i] ).Direction == eDirection.Output ) {
							cell = table.Cell( row, 5 );
							cell.Range.Alignment = WdAlignment.Left;

							cell.Range.Text = Convert.ToString( _profile.NVItems[i].HasCOV );
						}

						if( ( (ILONNetworkItem)_profile.NVItems[i] ).Direction == eDirection.Input ) {
							cell = table.Cell( row, 6 );
							cell.Range.Alignment = WdAlignment.Left;

							cell.Range.Text = Convert.ToString( _profile.NVItems[i].HasHeartBeat );
						}

						cell = table.Cell( row, 7 );
						cell.Range.Alignment = WdAlignment.Center;

						cell.Range.Text = Convert.ToString( ( (LONNetworkNV)_profile.NVItems[i] ).LONIndex );

						cell = table.Cell( row, 8 );
						cell.Range.Alignment = WdAlignment.Left;

						cell.Range.Text = ( (ILONNetworkItem)_profile.NVItems[i] ).SelfDocumentation;
					}
					Cursor.Current = Cursors.WaitCursor;
					// The step is truncated to an int each time. For n items, the total added is n
					// times the truncated 40/(n+1), which stays below 40, so the bar is still
					// under 50 before the fixed jump to 53.
					iAcPercentage = iAcPercentage + (int)val;
					app.SetPercentage( iAcPercentage );
				}

				doc.InsertNewLine();
				doc.FontSize = 8;
				doc.FontBold = Convert.ToInt32( true );
				doc.InsertText( "Configuration Parameters:" );
				app.SetPercentage( 53 );

				doc.InsertNewLine();
				doc.InsertNewLine();

				Cursor.Current = Cursors.WaitCursor;
				row = 1;
				// The parameter table starts over with its own header row, so the row counter is
				// reset to 1.
				table = app.CreateTable( 1, 6);
				
				table.SetColumWidth( 1, 120f );
				table.SetColumWidth( 2, 75f );
				table.SetColumWidth( 3, 75f );
				table.SetColumWidth( 4, 40f );
				table.SetColumWidth( 5, 50f );
				table.SetColumWidth( 6, 75f );


				for( i = 0; i < _titleCP.Length; i++ ) {
					cell = table.Cell( row, i + 1 );
					cell.Range.Alignment = WdAlignment.Center;
					cell.Range.BaselineAlignment = WdBaselineAlignment.Center;
					cell.Range.Text = _titleCP[i];
					cell.BackgroundColor = Color.LightGray;
					Cursor.Current = Cursors.WaitCursor;
				}
				table.InsertRow();
				row += 1;
				for( i = 0; i < _titleCP.Length; i++ ) {
					cell = table.Cell( row, i + 1 );
					cell.BackgroundColor = Color.White;
					doc.FontSize = 8;
					doc.FontBold = Convert.ToInt32( false );
					Cursor.Current = Cursors.WaitCursor;
				}
				
				iAcPercentage = 55;
				app.SetPercentage( iAcPercentage );

				// This uses the same scheme as the network variables, but shares 45 percent
				// starting from 55. With 4 items, the step is 45/5 = 9, so the bar moves 64, 73,
				// 82, 91.
				if( _profile.CPItems.Count > 0 )
					val = (double)( 45f / ( _profile.CPItems.Count + 1 ) );
				else
					val = 45;

				for( i = 0; i < _profile.CPItems.Count; i++ ) {
					if( ( (LONNetworkCP)_profile.CPItems[i] ).OnTheNetwork ) {
						table.InsertRow();
						row += 1;
						cell = table.Cell( row, 1 );
						cell.Range.Alignment = WdAlignment.Left;

						cell.Range.Text = ( (ILONNetworkItem)_profile.CPItems[i] ).Name;

						cell = table.Cell( row, 2 );

						// Numeric defaults are shown right-aligned as a number. Enum defaults are
						// shown as their number, a comma and their text. A null or other value
						// type is shown as a centered "-".
						if( ( (ILONNetworkItem)_profile.CPItems[i] ).Value != null && ( (ILONNetworkItem)_profile.CPItems[i] ).Value is NumericValue ) {
							cell.Range.Alignment = WdAlignment.Right;

							cell.Range.Text = Convert.ToString( ( (NumericValue)( (ILONNetworkItem)_profile.CPItems[i] ).Value ).ToNumeric( ) );
						}
						else if( ( (ILONNetworkItem)_profile.CPItems[i] ).Value != null && ( (ILONNetworkItem)_profile.CPItems[i] ).Value is EnumValue ) {
							cell.Range.Alignment = WdAlignment.Left;

							cell.Range.Text = Convert.ToString( ( (EnumValue)( (ILONNetworkItem)_profile.CPItems[i] ).Value ).ToNumeric() ) + ", " + ( (EnumValue)( (ILONNetworkItem)_profile.CPItems[i] ).Value ).ToString();
						}
						else {
							cell.Range.Alignment = WdAlignment.Center;

							cell.Range.Text = "-";
						}

						cell = table.Cell( row, 3 );
						cell.Range.Alignment = WdAlignment.Left;

						cell.Range.Text = ( (ILONNetworkItem)_profile.CPItems[i] ).Type.ToString();

						if( ( (ILONNetworkItem)_profile.CPItems[i] ).Type != null && ( (ILONNetworkItem)_profile.CPItems[i] ).Type is INumericType ) {
							cell = table.Cell( row, 4 );
							cell.Range.Alignment = WdAlignment.Center;

							INumericType nt = (INumericType)( (ILONNetworkItem)_profile.CPItems[i] ).Type;
							cell.Range.Text = nt.UnitsOfMeasures[(eMeasureSystem)_measureSystem].Unit.Label;
						}

						cell = table.Cell( row, 5 );
						cell.Range.Alignment = WdAlignment.Center;

						cell.Range.Text = Convert.ToString( ( (LONNetworkCP)_profile.CPItems[i] ).LONIndex );

						cell = table.Cell( row, 6 );
						cell.Range.Alignment = WdAlignment.Left;

						cell.Range.Text = ( (ILONNetworkItem)_profile.CPItems[i] ).SelfDocumentation;
					}
					Cursor.Current = Cursors.WaitCursor;
					iAcPercentage = iAcPercentage + (int)val;
					app.SetPercentage( iAcPercentage );
				}
				// The document is saved only if every row was written; an exception skips straight
				// to the finally block, so nothing is saved.
				doc.Save(  );
				Cursor.Current = Cursors.WaitCursor;
			}
			finally {
				if( app != null )
					app.HideProgressBar();
				if( doc != null )
					doc.Close();
				if( app != null )
					app.Quit();
			}
			Cursor.Current = cResult;
			return true;
		}
	}
}
