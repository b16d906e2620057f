namespace JALBERIO.FX.Applications.Data.Converters.GatewayConverter
{
    #region USING

    using System.Xml;

    using JALBERIO.FX.Applications.Data.Serializers;
    using JALBERIO.Common.Items;

    #endregion

    /// <summary>
    /// The error level enum.
    /// </summary>
    internal enum ConvErrorLevel
    {
        /// <summary>
        /// Levels run from least to most severe, so ordering comparisons depend on this declaration
        /// order.
        /// </summary>
        All,
        Warning,
        Critical
    }

    /// <summary>
    /// The gateway attribute interface.
    /// </summary>
    internal interface IConvGwAttribute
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
        /// Gets or sets a value indicating whether this <see cref="IConvGwAttribute"/> is enabled.
        /// </summary>
        /// <value><c>true</c> if enabled; otherwise, <c>false</c>.</value>
        bool Enabled { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [bind as input].
        /// </summary>
        /// <value><c>true</c> if [bind as input]; otherwise, <c>false</c>.</value>
        bool BindAsInput { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [bind as output].
        /// </summary>
        /// <value><c>true</c> if [bind as output]; otherwise, <c>false</c>.</value>
        bool BindAsOutput { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [bind as attributes].
        /// </summary>
        /// <value><c>true</c> if [bind as attributes]; otherwise, <c>false</c>.</value>
        bool BindAsAttribute { get; set; }

        /// <summary>
        /// Gets the type of the item.
        /// </summary>
        /// <value>The type of the item.</value>
        int ItemType { get; }


        /// <summary>
        /// Gets the attribute number.
        /// </summary>
        /// <value>The attribute number.</value>
        string AttributeNumber { get; }

        /// <summary>
        /// Gets the mode.
        /// </summary>
        /// <value>The mode.</value>
        int Mode { get; }

        /// <summary>
        /// Equalses the specified gw attribute.
        /// </summary>
        /// <param name="oGwAttribute">The gw attribute.</param>
        /// <returns></returns>
        bool Equals(IConvGwAttribute oGwAttribute);

        /// <summary>
        /// Gets a value indicating whether this instance is bound.
        /// </summary>
        /// <value><c>true</c> if this instance is bound; otherwise, <c>false</c>.</value>
        bool IsBound { get; }

        /// <summary>
        /// Gets the gw point.
        /// </summary>
        /// <value>The gw point.</value>
        IConvGwPoint GwPoint { get; }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <value>The value.</value>
        string Value { get; }

        /// <summary>
        /// Gets a value indicating whether this instance has value.
        /// </summary>
        /// <value><c>true</c> if this instance has value; otherwise, <c>false</c>.</value>
        bool HasValue { get; }

    }

    /// <summary>
    /// The set of attributes belonging to one gateway point. It is built from the point's device
    /// XML node, can be compared with another set, merged with it, and searched by key through
    /// GetItem.
    /// </summary>
    internal interface IConvGwAttributes : System.Collections.Generic.IEnumerable<IConvGwAttribute>
    {
        /// <summary>
        /// Builds the specified XML node device.
        /// </summary>
        /// <param name="oXmlNodeDevice">The XML node device.</param>
        void Build(XmlNode oXmlNodeDevice);

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="strKey">The string key.</param>
        /// <returns></returns>
        IConvGwAttribute GetItem(string strKey);

        /// <summary>
        /// Equalses the specified gw attributes.
        /// </summary>
        /// <param name="oGwAttributes">The gw attributes.</param>
        /// <returns></returns>
        bool Equals(IConvGwAttributes oGwAttributes);

        /// <summary>
        /// Merges the specified gw attributes.
        /// </summary>
        /// <param name="oGwAttributes">The gw attributes.</param>
        void Merge(IConvGwAttributes oGwAttributes);

        /// <summary>
        /// Gets the count.
        /// </summary>
        /// <value>The count.</value>
        int Count { get; }
    }
}
