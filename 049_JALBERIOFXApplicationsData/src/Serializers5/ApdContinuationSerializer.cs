/*
 * Writes the continuation for one connection as a "Continuations" element. It holds one ContMaster
 * block and then a ContSlave block for each slave whose first target is this connection's target.
 * ContinuationElement reads name, location and extra points from either a master or a slave, so
 * pSaveContinuationElement can write both the same way. Returns null when the connection has no
 * continuation, which tells ApdConnectionSerializer to write the target's extra points instead.
 */
using System.Xml;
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
  public class ApdContinuationSerializer
  {
    //************************************************************
    #region Nested classes

    private class ContinuationElement
    {
      //*************************
      #region Constructors

      public ContinuationElement(object oContElement)
      {
        // A master uses its own path as the graphic target for extra points. An object that is
        // neither master nor slave leaves all three values null.
        IContinuationMaster oMaster = oContElement as IContinuationMaster;
        if (oMaster != null)
        {
          m_Name = oMaster.Parent.Name;
          m_Location = oMaster.Location.ToString(',');
          m_Extrapoint = ApdConnectionSerializer.SerializeExtrapoint(oMaster);
        }

        IContinuationSlave oSlave = oContElement as IContinuationSlave;
        if (oSlave != null)
        {
          m_Name = oSlave.Parent.Name;
          m_Location = oSlave.Location.ToString(',');
          // A slave uses the path of its first target. Without targets, Extrapoint stays null and
          // no ExtraPoints node is written for it.
          if ((oSlave.Targets != null) && (oSlave.Targets.Count > 0))
            m_Extrapoint = ApdConnectionSerializer.SerializeExtrapoint((IGraphicTarget)oSlave.Targets[0]);
        }
      }

      #endregion
      //*************************
      #region Fields

      private string m_Name;
      private string m_Location;
      private string m_Extrapoint;

      #endregion
      //*************************
      #region Properties

      public string Extrapoint
      {
        get
        {
          return m_Extrapoint;
        }
      }

      public string Location
      {
        get
        {
          return m_Location;
        }
      }

      public string Name
      {
        get
        {
          return m_Name;
        }
      }

      #endregion
    }

    #endregion    
    //************************************************************
    #region Methods

    public XmlElement SerializePart(XmlDocument destDoc, IContinuation oContinuaton, ITarget trg)
    {
      XmlElement resultEl = null;

      // A null continuation yields null, not an empty element.
      if (oContinuaton != null)
      {
        resultEl = destDoc.CreateElement("Continuations");
        XmlElement contMasterEl = XmlUtility.AddNode(destDoc, resultEl, "ContMaster");

        pSaveContinuationElement(destDoc, contMasterEl, new ContinuationElement(oContinuaton.Master));

        foreach (IContinuationSlave oContSlave in oContinuaton.Slaves)
        {
          // Compares by reference, so a slave is written only when its first target is this very
          // target object; slaves with no targets are skipped.
          if ((oContSlave.Targets != null) && (oContSlave.Targets.Count > 0) && (oContSlave.Targets[0] == trg))
          {
            XmlElement contSlaveEl = XmlUtility.AddNode(destDoc, resultEl, "ContSlave");

            pSaveContinuationElement(destDoc, contSlaveEl, new ContinuationElement(oContSlave));
          }
        }
      }

      return resultEl;
    }

    /// <summary>
    /// Name and Position are always added; ExtraPoints only when the string is non-empty.
    /// </summary>
    private void pSaveContinuationElement(XmlDocument destDoc, XmlElement oParentEl, ContinuationElement oContElement)
    {
      XmlUtility.AddNode(destDoc, oParentEl, "Name", oContElement.Name);
      XmlUtility.AddNode(destDoc, oParentEl, "Position", oContElement.Location);
      if (!string.IsNullOrEmpty(oContElement.Extrapoint))
        XmlUtility.AddNode(destDoc, oParentEl, "ExtraPoints", oContElement.Extrapoint);
    }

    #endregion    
  }
}
