/*
 * Rescales the canvas positions of every element in a container tree, and the bend points of its
 * link paths, between two coordinate scales that differ by FACTOR. Calibrate divides coordinates
 * by FACTOR and adds small offsets; DeCalibrate removes the offsets and multiplies by FACTOR. Both
 * record each element's previous location and each path's previous text form in static
 * dictionaries, which RestoreLocations writes back and then clears. This state is static and
 * shared, so one pass and its restore must finish before the next pass begins. A new Calibrate or
 * DeCalibrate discards any data not yet restored.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Drawing;
using JALBERIO.FX.Common.Drawing;
using GraphicPoint = JALBERIO.Utilities.Drawing.GraphicPoint;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Provides a heuristic method to adjust items position
	/// </summary>
	public static class EuristicGraphicalCalibrator
	{
		#region Fields

		/// <summary>
		/// After scaling, an item whose X is within this many pixels of an earlier item's X is
		/// snapped to that X.
		/// </summary>
		public const int DELTA_PIXEL = 10;
		/// <summary>
		/// Scale factor between the two coordinate spaces. Integer division drops the remainder, so
		/// 307 becomes 20 and goes back as 300.
		/// </summary>
		public const int FACTOR = 15;
		#endregion

		#region Methods
		public static void Calibrate(IContainerElement oContainerElement)
		{
			m_RestoringLocations = new Dictionary<ICanvasElement, Point>();
			m_RestoringPath = new Dictionary<IGraphicTarget, string>();
			pCalibrateAll(oContainerElement, false);
		}

		public static void DeCalibrate(IContainerElement oContainerElement)
		{
			m_RestoringLocations = new Dictionary<ICanvasElement, Point>();
			m_RestoringPath = new Dictionary<IGraphicTarget, string>();
			pCalibrateAll(oContainerElement, true);
		}

		/// <summary>
		/// Works after either pass. Once it runs, both dictionaries are null, so a second call does
		/// nothing until another pass records new data.
		/// </summary>
		public static void RestoreLocations()
		{
			if (m_RestoringLocations != null)
			{
				Point oPt;
				//Restore point
				foreach (ICanvasElement canv in m_RestoringLocations.Keys)
				{
					oPt = m_RestoringLocations[canv];
					canv.Location = new GraphicPoint(oPt.X, oPt.Y);
				}
				
			}
			if (m_RestoringPath != null)
			{
				//restore Path
				foreach (IGraphicTarget gt in m_RestoringPath.Keys)
				{
					// Paths are parsed back from text with the same ';' and ',' separators used
					// when they were stored.
					gt.PathToSource = GraphicPath.Parse(m_RestoringPath[gt], ';', ',');
				}
			}
			//Cleaning data
			m_RestoringLocations = null;
			m_RestoringPath = null;
		}

		#endregion

		#region Private Helper Methods

		/// <summary>
		/// Visits the container itself, then its inputs, outputs and attributes, then its
		/// continuations, then each child. It recurses into child containers and treats every other
		/// child as a single canvas element with a profile.
		/// </summary>
		private static void pCalibrateAll(IContainerElement oContainerElement, bool invert)
		{
			ICanvasElement oCanv = oContainerElement as ICanvasElement;
			if (oCanv != null)
			{
				pAdjustLocation(oContainerElement.Name, oCanv, false, invert);
			}

			pCalibrateProfile(oContainerElement, invert);
			pCalibrateContinuations(oContainerElement, invert);

			foreach (IApplicationElement oApplicationElement in oContainerElement.AppElements)
			{
				if (oApplicationElement is IContainerElement)
				{
					pCalibrateAll(oApplicationElement as IContainerElement, invert);
				}
				else
				{
					pAdjustLocation(oContainerElement.Name, oApplicationElement as ICanvasElement, false, invert);
					pCalibrateProfile(oApplicationElement, invert);
				}

			}
		}

		/// <summary>
		/// Calibrate gives X/15 + dx and Y/15 + dy. DeCalibrate gives (X + dx)*15 and (Y + dy)*15
		/// with the signs of dx and dy flipped, so the two passes undo each other up to integer
		/// truncation. Network items shift by 5 in Y, and text-aligned items shift by the rendered
		/// width of their name. For example, a network item at Y 150 becomes 150/15 + 5 = 15, and
		/// de-calibrating 15 gives (15 - 5)*15 = 150.
		/// </summary>
		private static void pAdjustLocation(string sName, ICanvasElement oCanvasElement, bool bNeedTextAlignment, bool invert)
		{
			// An element with no location is put at (0, 0) and is not recorded, so
			// RestoreLocations leaves it there.
			if (oCanvasElement.Location != null)
			{
				Font oFont = m_oFont;

				int dy = 0;
				if (oCanvasElement is INetworkItem)
				{
					dy = invert ? -5 : 5;
				}

				int dx = 0;
				if (bNeedTextAlignment)
				{
					if (oCanvasElement is IContinuationMaster || oCanvasElement is IContinuationSlave)
					{
						oFont = m_oContinuationFont;
					}

					// calibration for text alignment
					SizeF oStringSizeF = m_oGraphics.MeasureString(sName, oFont);
					int stringWidth = (int)oStringSizeF.Width;

					dx += invert ? -stringWidth : stringWidth;
				}

				int newX = invert ? (oCanvasElement.Location.X + dx) * FACTOR : oCanvasElement.Location.X / FACTOR + dx;
				int newY = invert ? (oCanvasElement.Location.Y + dy) * FACTOR : oCanvasElement.Location.Y / FACTOR + dy;

				// Results are clamped at 0, so a coordinate that would go negative is not
				// recovered by the opposite pass, only by RestoreLocations.
				if (newX < 0) newX = 0;
				if (newY < 0) newY = 0;

				//Store original data
				m_RestoringLocations.Add(oCanvasElement, new System.Drawing.Point(oCanvasElement.Location.X, oCanvasElement.Location.Y));
				
				//Modify point
				oCanvasElement.Location = new GraphicPoint(newX, newY);

			}
			else
			{
				oCanvasElement.Location = new GraphicPoint(0, 0);
			}
		}

		/// <summary>
		/// Inputs are shifted by the width of their name and then X-aligned with one another, and
		/// outputs get no text offset. Attributes are moved only on device applications and macro
		/// objects, and their paths are not rescaled.
		/// </summary>
		private static void pCalibrateProfile(IApplicationElement oAppElement, bool invert)
		{
			GraphicPoint oLocation;

			int nIndex;
			IApplicationItem oAppItem;
			ICanvasElement oCanvasElement;

			IList<ICanvasElement> arrCanvasInputs = new List<ICanvasElement>();

			if (oAppElement.Inputs != null)
			{
				int nFinal = oAppElement.Inputs.Count - 1;
				for (nIndex = 0; nIndex <= nFinal; nIndex++)
				{
					oAppItem = oAppElement.Inputs[nIndex];
					oCanvasElement = oAppItem as ICanvasElement;
					if (oCanvasElement != null)
					{
						pAdjustLocation(oAppItem.Name, oCanvasElement, true, invert);
						arrCanvasInputs.Add(oCanvasElement);
					}
					pAdjustExtraPoints(oAppItem as IGraphicTarget, invert);
				}
			}

			if (oAppElement.Outputs != null)
			{
				int nFinal = oAppElement.Outputs.Count - 1;
				for (nIndex = 0; nIndex <= nFinal; nIndex++)
				{
					oAppItem = oAppElement.Outputs[nIndex];
					oCanvasElement = oAppItem as ICanvasElement;
					if (oCanvasElement != null)
					{
						pAdjustLocation(oAppItem.Name, oCanvasElement, false, invert);
					}
					pAdjustExtraPoints(oAppItem as IGraphicTarget, invert);
				}
			}

			if (oAppElement.Attributes != null)
			{
				if (oAppElement is IDeviceApplication || oAppElement is IMacroObject)
				{
					int nFinal = oAppElement.Attributes.Count - 1;
					for (nIndex = 0; nIndex <= nFinal; nIndex++)
					{
						oAppItem = oAppElement.Attributes[nIndex];
						oCanvasElement = oAppItem as ICanvasElement;
						if (oCanvasElement != null)
						{
							pAdjustLocation(oAppItem.Name, oCanvasElement, false, invert);
						}
					}
				}
			}
			
			// Each input is compared with all later inputs, using its already-snapped X. With X
			// values 100, 108 and 116, 108 snaps to 100, while 116 stays because it is 16 away
			// from 100.
			int nLast = arrCanvasInputs.Count - 1;
			for (nIndex = 0; nIndex <= nLast; nIndex++)
			{
				oLocation = arrCanvasInputs[nIndex].Location;
				pAlignProxyPoints(oLocation, arrCanvasInputs, nIndex + 1, nLast, DELTA_PIXEL);
			}

		}

		/// <summary>
		/// The path is saved in text form before its points are changed in place. Points are only
		/// scaled, without the dx and dy offsets used for element locations.
		/// </summary>
		private static void pAdjustExtraPoints(IGraphicTarget oTarget, bool invert)
		{
			if (oTarget != null && oTarget.PathToSource != null)
			{
				m_RestoringPath.Add(oTarget, oTarget.PathToSource.Serialize(';', ','));
				int nLast = oTarget.PathToSource.Points.Count;
				for (int ptIndex = 0; ptIndex < nLast; ptIndex++)
				{
					GraphicPoint oPt = oTarget.PathToSource.Points[ptIndex];

					int newx = invert ? oPt.X * FACTOR : oPt.X / FACTOR;
					int newy = invert ? oPt.Y * FACTOR : oPt.Y / FACTOR;

					oTarget.PathToSource.Points[ptIndex] = new GraphicPoint(newx, newy);
				}
			}
		}

		/// <summary>
		/// Masters are moved without a text offset and have their paths rescaled. Slaves are offset
		/// by their continuation's name width and then X-aligned together across all continuations
		/// of the container.
		/// </summary>
		private static void pCalibrateContinuations(IContainerElement oContainer, bool invert)
		{
			GraphicPoint oLocation;

            IList<ICanvasElement> arrSlaves = new List<ICanvasElement>();
			foreach (IContinuation continuation in oContainer.Continuations)
			{
				pAdjustLocation(continuation.Name, continuation.Master, false, invert);
				pAdjustExtraPoints(continuation.Master, invert);

				foreach (IContinuationSlave slave in continuation.Slaves)
				{
					pAdjustLocation(continuation.Name, slave, true, invert);
					arrSlaves.Add(slave);
				}
			}

			int nLast = arrSlaves.Count - 1;
			for (int nIndex = 0; nIndex <= nLast; nIndex++)
			{
				oLocation = arrSlaves[nIndex].Location;
				pAlignProxyPoints(oLocation, arrSlaves, nIndex + 1, nLast, DELTA_PIXEL);
			}
		}

		/// <summary>
		/// Snaps the X of the items from startIndex to endIndex, inclusive, to originalPoint.X when
		/// they are within delta of it; Y is left unchanged.
		/// </summary>
		private static void pAlignProxyPoints(GraphicPoint originalPoint, IList<ICanvasElement> itemList, int startIndex, int endIndex, int delta)
		{
			for (int index = startIndex; index <= endIndex; index++)
			{
				ICanvasElement oCanvElem = itemList[index];
				if (Math.Abs(oCanvElem.Location.X - originalPoint.X) <= delta)
				{
					oCanvElem.Location.X = originalPoint.X;
				}
			}
		}

		#endregion

		#region Private Properties

		private static Dictionary<ICanvasElement, Point> m_RestoringLocations = null;
		private static Dictionary<IGraphicTarget,string> m_RestoringPath = null;
		private static Graphics m_oGraphics = null;
		private static Font m_oFont = null;
		private static Font m_oContinuationFont = null;

		#endregion

		#region Creator / Destructor

		static EuristicGraphicalCalibrator()
		{
			// The bitmap exists only to provide a Graphics object for measuring text widths.
			Bitmap oBitmap = new Bitmap(1024, 768);
			m_oGraphics = Graphics.FromImage(oBitmap);
			m_oFont = new Font("Times New Roman", 8.25F, FontStyle.Bold);
			m_oContinuationFont = new Font("Times New Roman", 8.25F, FontStyle.Regular);
		}

		#endregion
	}
}
