/*
 * Builds a "Connections" XML element that lists every source-to-target link inside a container.
 * For an IApplication, SerializePart first walks the network profile's volatile items and then its
 * permanent items. It then walks the outputs of each application element that is not an
 * IExternalObject. pAddItems decides which source/target pairs count, and pAddItemNode writes one
 * Item per pair with Source and Target info from pAddInfos. Each Item then gets either a
 * continuation block from the shared ApdContinuationSerializer or, only when there is none, the
 * target's extra points. The static SerializeExtrapoint is also called by the continuation
 * serializer.
 */
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.Xml;

namespace JALBERIO.FX.Applications.Data.Serializers5
{
  public class ApdConnectionSerializer
  {
    //************************************************************
    #region Fields

    private ApdContinuationSerializer m_ContinuationSerializer;

    #endregion
    //************************************************************
    #region Constructors

    public ApdConnectionSerializer()
    {
      m_ContinuationSerializer = new ApdContinuationSerializer();
    }

    #endregion
    //************************************************************
    #region Methods

    public XmlElement SerializePart(XmlDocument destDoc, IContainerElement oContainer)
    {
      // Stays null unless at least one Item was added, so callers receive null, never an empty
      // Connections element.
      XmlElement resultEl = null;

      XmlElement consEl = destDoc.CreateElement("Connections");

      // Only application containers have a network profile, so only they contribute network items;
      // each Item is written in the order the collections are walked.
      if (oContainer is IApplication)
      {
        IApplication app = oContainer as IApplication;
        pAddItems(destDoc, consEl, oContainer, app.NetworkProfile.VolatilesItems);
        pAddItems(destDoc, consEl, oContainer, app.NetworkProfile.PermanentItems);
      }

      foreach (IApplicationElement appElement in oContainer.AppElements)
      {
        // External objects are skipped, so their outputs are never listed as connections.
        if (appElement is IExternalObject)
          continue;

        pAddItems(destDoc, consEl, oContainer, appElement.Outputs);
      }

      if (consEl.ChildNodes.Count > 0)
        resultEl = consEl;

      return resultEl;
    }

    /// <summary>
    /// Returns "" when the target has no PathToSource, otherwise the point count plus one, a ';',
    /// then the path's own Serialize output with ';' and ',' passed in; for example, a path holding
    /// 2 points gives a string starting "3;".
    /// </summary>
    public static string SerializeExtrapoint(IGraphicTarget trg)
    {
      string result = "";

      if (trg.PathToSource != null)
      {
        int pointsCount = trg.PathToSource.Points.Count;
        result = (pointsCount + 1) + ";" + trg.PathToSource.Serialize(';', ',');
      }

      return result;
    }

    private void pAddItems(XmlDocument destDoc, XmlElement oConsEl, IContainerElement oContainer, System.Collections.IEnumerable iItems)
    {
      foreach (IApplicationItem sourceItem in iItems)
      {
        // Output items are treated as sources and give one Item per target; other items are
        // handled by category, and any category not listed below adds nothing.
        switch (sourceItem.Direction)
        {
          case eDirection.Output:
            {
              ISource source = sourceItem as ISource;
              if (source.Targets == null)
                break;   //item could be emptied by previous executions

              foreach (ITarget target in source.Targets)
              {
                pAddItemNode(destDoc, oConsEl, oContainer, source, target);
              }

              break;
            }
          default:
            switch (sourceItem.ItemCategory)
            {
              case eItemCategory.NETWORK_OUTPUT:
                {
                  ITarget targetItem = sourceItem as ITarget;
                  // A network output is the target end, so its pair comes from its Source; an
                  // unconnected one (null Source) writes nothing.
                  ISource sourceItem2 = targetItem.Source;

                  if (sourceItem2 != null)
                  {
                    pAddItemNode(destDoc, oConsEl, oContainer, sourceItem2, targetItem);
                  }
                  break;
                }
              case eItemCategory.IO_VIRTUAL:
                ISource source = sourceItem as ISource;
                if (source.Targets == null)
                  break;

                foreach (ITarget target in source.Targets)
                {
                  IApplicationItem item = target as IApplicationItem;
                  // A virtual IO item counts as a source only toward targets whose direction is
                  // Output; other targets are skipped. The cast assumes every target is an
                  // IApplicationItem.
                  if (item.Direction == eDirection.Output)
                  {
                    pAddItemNode(destDoc, oConsEl, oContainer, source, target);
                  }
                }
                break;
            }
            break;
        }
      }
    }

    /// <summary>
    /// Writes Item with Source and Target children, in that order, before any continuation or extra
    /// points.
    /// </summary>
    private void pAddItemNode(XmlDocument destDoc, XmlElement oConsEl, IContainerElement oContainer, ISource src, ITarget trg)
    {
      XmlElement itemEl = XmlUtility.AddNode(destDoc, oConsEl, "Item");
      XmlElement sourceEl = XmlUtility.AddNode(destDoc, itemEl, "Source");

      pAddInfos(destDoc, sourceEl, src);

      XmlElement targetEl = XmlUtility.AddNode(destDoc, itemEl, "Target");

      pAddInfos(destDoc, targetEl, trg);

      //Continuation
      XmlElement contEl = m_ContinuationSerializer.SerializePart(destDoc, oContainer.Continuations.GetContinuation(src, trg),trg);

      // A continuation carries its own extra points per master and slave, so when one exists the
      // target's own ExtraPoints are not written.
      if (contEl != null)
      {
        itemEl.AppendChild(contEl);
        return;
      }

      //Extrapoints
      string strExtrapoints = SerializeExtrapoint((IGraphicTarget)trg);

      // The target must be an IGraphicTarget (the cast throws otherwise); an empty result adds no
      // ExtraPoints node.
      if (!string.IsNullOrEmpty(strExtrapoints))
        XmlUtility.AddNode(destDoc, itemEl, "ExtraPoints", strExtrapoints);
    }

    /// <summary>
    /// Encodes an item as Type, Index and SubIndex, all written even when they are 0. For example,
    /// an IO item with ContainerIndex 4 and PositionIndex 2 gives Type 7, Index 4, SubIndex 2.
    /// </summary>
    private void pAddInfos(XmlDocument destDoc, XmlElement oParentEl, IConnectionItem oCnItem)
    {
      int itemType = 0;
      int index = 0;
      int subIndex = 0;

      // Both casts throw InvalidCastException unless the item implements IApplicationItem and
      // ICollectableElement.
      IApplicationItem item = (IApplicationItem)oCnItem;
      ICollectableElement collectableEl = (ICollectableElement)oCnItem;

      switch (item.ItemCategory)
      {
        // Network items carry only a position; their SubIndex stays 0.
        case eItemCategory.NETWORK_INPUT:
          itemType = 3;
          index = collectableEl.PositionIndex;
          break;
        case eItemCategory.NETWORK_OUTPUT:
          itemType = 2;
          index = collectableEl.PositionIndex;
          break;

        case eItemCategory.IO:
          itemType = 7;
          index = collectableEl.ContainerIndex;           
          subIndex = collectableEl.PositionIndex;
          break;

        case eItemCategory.IO_VIRTUAL:
          itemType = 8;
          index = collectableEl.ContainerIndex;
          subIndex = collectableEl.PositionIndex;
          break;

        case eItemCategory.GENERIC:
        case eItemCategory.ALARM:
        case eItemCategory.CONSTANT:
          // These categories reuse the IO codes: 7 for an Output direction, 8 for any other
          // direction.
          itemType = (item.Direction == eDirection.Output) ? 7 : 8;
          index = collectableEl.ContainerIndex;
          subIndex = collectableEl.PositionIndex;
          break;

        // APP_PIN, like any category not listed, is written as Type 0, Index 0, SubIndex 0.
        case eItemCategory.APP_PIN:
          break;
      }

      XmlUtility.AddNode(destDoc, oParentEl, "Type", itemType.ToString());
      XmlUtility.AddNode(destDoc, oParentEl, "Index", index.ToString());
      XmlUtility.AddNode(destDoc, oParentEl, "SubIndex", subIndex.ToString());
    }
    #endregion  
  }
}
