using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.Points
{
   /// <summary>
   /// The class represent a simple text point
   /// </summary>
   [System.Serializable]
   public class TextPoint : InfoPoint
   {
      #region Constructors

      /// <summary>
      /// Returns a new instance of a TextPoint
      /// </summary>
      internal TextPoint(IPointType type, Location pointLabelLocation, int maxPointLength, IDataPoint dataPoint)
         : base(type, pointLabelLocation, maxPointLength, 0, dataPoint)
      {
      }

      #endregion


      #region InfoPoint Members

      /// <summary>
      /// The value label takes the point label's current location, so the text and its value share
      /// one position.
      /// </summary>
      internal override Location _computeValueLabelLocation()
      {
         return m_pointLabelLocation.CurrentLocation;
      }

      #endregion
   }
}
