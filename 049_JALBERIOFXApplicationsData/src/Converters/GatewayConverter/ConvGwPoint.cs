namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    #region USING
    using System.Xml;
    using System.Collections.Generic;
    using JALBERIO.FX.Applications.Data.Serializers;
    using JALBERIO.Common.Items;

    #endregion

    /// <summary>
    /// A gateway point as read for conversion, with its identity, the device that owns it and its
    /// attributes.
    /// </summary>
    internal interface IConvGwPoint
    {
        /// <summary>
        /// Gets the key.
        /// </summary>
        /// <value>The key.</value>
        string Key { get; }

        /// <summary>
        /// Gets the name of the short.
        /// </summary>
        /// <value>The name of the short.</value>
        string ShortName { get; }

        /// <summary>
        /// Gets the description.
        /// </summary>
        /// <value>The description.</value>
        string Description { get; }

        /// <summary>
        /// Gets the type ID.
        /// </summary>
        /// <value>The type ID.</value>
        string TypeID { get; }

        /// <summary>
        /// Gets the ID.
        /// </summary>
        /// <value>The ID.</value>
        string ID { get; }

        /// <summary>
        /// Gets the attributes.
        /// </summary>
        /// <value>The attributes.</value>
        IConvGwAttributes Attributes { get; }

        /// <summary>
        /// Gets the device.
        /// </summary>
        /// <value>The device.</value>
        ConvGwDevice Device { get; }

        /// <summary>
        /// Gets a value indicating whether this <see cref="IConvGwPoint"/> is enabled.
        /// </summary>
        /// <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
        bool Enabled { get; }
    }

    /// <summary>
    /// The collection of gateway points. Build fills it from an XML node and reports success as a
    /// boolean. Merge combines another collection into this one. GetItem looks points up by key,
    /// and FindFirstMatchingAttribute searches their attributes by key.
    /// </summary>
    internal interface IConvGwPoints : IEnumerable<IConvGwPoint>
    {
        /// <summary>
        /// Builds the specified XML node.
        /// </summary>
        /// <param name="oXmlNode">The XML node.</param>
        /// <returns></returns>
        bool Build(XmlNode oXmlNode);

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="strKey">The string key.</param>
        /// <returns></returns>
        IConvGwPoint GetItem(string strKey);

        /// <summary>
        /// Equalses the specified gw points .
        /// </summary>
        /// <param name="oGwPoints">The gw points .</param>
        /// <returns></returns>
        bool Equals(IConvGwPoints oGwPoints);

        /// <summary>
        /// Merges the specified gw points.
        /// </summary>
        /// <param name="oGwPoints">The gw points.</param>
        void Merge(IConvGwPoints oGwPoints);

        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <value>The count.</value>
        int Count { get; }

        /// <summary>
        /// Finds the first matching attribute.
        /// </summary>
        /// <param name="strKey">The string key.</param>
        /// <returns></returns>
        IConvGwAttribute FindFirstMatchingAttribute(string strKey);

    }
}
