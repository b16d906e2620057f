/*
 * Defines a data point that carries an optional placeholder key. The key is copied by the copy
 * constructor, and therefore by Clone, and is written into the serialized XML node.
 */
using System;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using System.Xml;
using JALBERIO.Common.Displays;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Displays.Points
{
   /// <summary>
   /// The class represent a simple text point
   /// </summary>
   [Serializable]
   public class TextDataPoint : DataPoint, IPlaceHolderDatapoint
   {
      #region Contructors
      public TextDataPoint(string name, DisplayApplication appl) : base(name, appl) { }
      public TextDataPoint(TextDataPoint tDp)
         : base((DataPoint)tDp)
      {
         // The base copy constructor cannot see this private field, so it is copied here to let
         // Clone keep the same placeholder key.
         _placeHolderKey = tDp._placeHolderKey;
      }
      #endregion

      #region Getters&Setters
      public string PlaceHolderKey
      {
         get { return _placeHolderKey; }
         set { _placeHolderKey = value; }
      }
      #endregion

      #region Members
      string _placeHolderKey;
      #endregion

      #region Methods

      public override object Clone()
      {
         return new TextDataPoint(this);
      }

      #endregion

      protected internal override void InnerSerialize(XmlDocument doc, XmlNode dataPointNode)
      {
         //Store the place holder
         if (!string.IsNullOrEmpty(_placeHolderKey))
         {
            // The key is written as the ObjItemKey attribute only when it is non-empty, so a point
            // whose key is null or empty leaves the node without that attribute.
            XmlUtility.AddAttribute(doc, dataPointNode, "ObjItemKey", _placeHolderKey);
         }
      }
   }
}
