/*
 * Reads external device categories and types from the XML file whose path DBConnections supplies,
 * and fills the shared ExternalDeviceRepository singleton with them. The builder is itself a
 * lazily created singleton, and LoadDevices parses the file only once per builder. Categories are
 * loaded first, so that each type can look up its category by ID. Each type element becomes one of
 * three type classes, chosen by its mapped channel info: analog input, other analog, or
 * non-analog. After FreeInstance, the next builder clears the repository before loading again.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;

using JALBERIO.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Devices.ExternalDevices;

namespace JALBERIO.FX.Devices.Factories
{
  public class ExternalDeviceBuilder
  {
     /// <summary>
     /// Element and attribute names used in the device types file; the category and type ID and
     /// Description constants refer to the same attribute names.
     /// </summary>
     private const String XML_EXTERNAL_DEVICES                       = "ExternalDevices";
     private const String XML_EXTERNAL_DEVICETYPE_CATEGORIES         = "ExternalDeviceTypesCategories";
     private const String XML_EXTERNAL_DEVICETYPE_CATEGORY           = "ExternalDeviceTypesCategory";
     private const String XML_EXTERNAL_DEVICETYPE_CATEGORY_ID        = "ID";
     private const String XML_EXTERNAL_DEVICETYPE_CATEGORY_DESCRIPTION = "Description";
     private const String XML_EXTERNAL_DEVICETYPES                   = "ExternalDeviceTypes";
     private const String XML_EXTERNAL_DEVICETYPE                    = "ExternalDeviceType";
     private const String XML_EXTERNAL_DEVICETYPE_ID                 = "ID";
     private const String XML_EXTERNAL_DEVICETYPE_CATEGORYID         = "CategoryID";
     private const String XML_EXTERNAL_DEVICETYPE_TYPE               = "Type";
     private const String XML_EXTERNAL_DEVICETYPE_DESCRIPTION        = "Description";
     private const String XML_EXTERNAL_DEVICETYPE_FWID               = "FWID";
     private const String XML_EXTERNAL_DEVICETYPE_MIN                = "Min";
     private const String XML_EXTERNAL_DEVICETYPE_MAX                = "Max";
     private const String XML_EXTERNAL_DEVICETYPE_UOM                = "UoM";
     private const String XML_EXTERNAL_DEVICETYPE_FUNCTION           = "Function";
     private const String XML_EXTERNAL_DEVICETYPE_QUANTITIES         = "MeasuredQuantitiesIDs";
     private const String XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS = "MappedChannelsInfos";
     private const String XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_TYPE    = "Type";
     private const String XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_MINNUMCH   = "MinNumCh";
     private const String XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_MAXNUMCH   = "MaxNumCh";
     private const String XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_DIRECTION = "Direction";
     private const String XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_CIRCUIT   = "CircuitTypes";
  
    private DBConnections m_dbCn;
    private ExternalDeviceRepository m_repository;
    /// <summary>
    /// Static, so it outlives FreeInstance. A builder created after FreeInstance clears the
    /// repository in its constructor and resets this flag, so LoadDevices reads the file
    /// again.
    /// </summary>
    private static Boolean m_DeviceLoaded = false;
    private static ExternalDeviceBuilder _theInstance;
    
    /// <summary>
    /// Private, so builders come only from GetInstance or CreateInstance. Creating, fetching and
    /// clearing the repository and then resetting the loaded flag means each new builder starts
    /// from an empty repository, discarding whatever an earlier builder loaded.
    /// </summary>
    private ExternalDeviceBuilder()
    {
      m_dbCn = DBConnections.GetInstance();
      ExternalDeviceRepository.CreateInstance();
      m_repository = (ExternalDeviceRepository) ExternalDeviceRepository.GetInstance();
      m_repository.ClearAll();
      m_DeviceLoaded = false;
    }
    
    static public ExternalDeviceBuilder GetInstance()
    {
      if (_theInstance == null)
      {
        _theInstance = new ExternalDeviceBuilder();   
      }
      return _theInstance;
    }

    /// <summary>
    /// Behaves the same as GetInstance: it returns the existing builder, or creates one if there is
    /// none.
    /// </summary>
    static public ExternalDeviceBuilder CreateInstance()
    {
      if (_theInstance == null)
      {
        _theInstance = new ExternalDeviceBuilder();
      }
      return _theInstance ;
    }
   
    /// <summary>
    /// Only drops the reference; the repository keeps its entries until the next builder's
    /// constructor clears them.
    /// </summary>
    static public void FreeInstance()
    {
      _theInstance = null;
    }
    
    /// <summary>
    /// Returns the same repository on every call, but only the first call after construction reads
    /// the file. The flag is set only after both loads finish, so if parsing throws, the next call
    /// reads the file again.
    /// </summary>
    public IExternalDeviceRepository LoadDevices()
    {
      if( ! m_DeviceLoaded )
      {  
        XPathDocument doc = new XPathDocument(  m_dbCn.ExternalDeviceTypesFile );
        XPathNavigator nav = doc.CreateNavigator();
        pLoadCategories( nav );
        pLoadTypes( nav );
        m_DeviceLoaded = true;
      }
      return m_repository;
    }

    /// <summary>
    /// Every element child of ExternalDevices/ExternalDeviceTypesCategories becomes one category,
    /// whatever its element name. GetAttribute returns an empty string for a missing attribute, so
    /// a category without an ID makes int.Parse throw a FormatException.
    /// </summary>
    private void pLoadCategories( XPathNavigator xNav )
    {
      XPathNavigator cats = xNav.SelectSingleNode( XML_EXTERNAL_DEVICES +"/"+ XML_EXTERNAL_DEVICETYPE_CATEGORIES );
      XPathNodeIterator iCats = cats.SelectChildren(XPathNodeType.Element);
      while( iCats.MoveNext())
      {
        XPathNavigator category = iCats.Current;
        int id              = int.Parse( category.GetAttribute( XML_EXTERNAL_DEVICETYPE_CATEGORY_ID,    "") );
        String description  = category.GetAttribute( XML_EXTERNAL_DEVICETYPE_CATEGORY_DESCRIPTION, "");
        IExternalDeviceCategory cat = new ExternalDeviceCategory(id, description);
        m_repository.AddExternalDeviceCategory(cat);    
      }
    }
    
    /// <summary>
    /// Builds one device type for each element child of ExternalDevices/ExternalDeviceTypes. ID and
    /// CategoryID must be numbers, and FWID is parsed only when the channel type is analog.
    /// </summary>
    private void pLoadTypes( XPathNavigator xNav )
    {
      XPathNavigator types = xNav.SelectSingleNode( XML_EXTERNAL_DEVICES +"/"+ XML_EXTERNAL_DEVICETYPES );
      XPathNodeIterator iType = types.SelectChildren(XPathNodeType.Element);
      while( iType.MoveNext())
      {
        XPathNavigator type      = iType.Current;
        int id                   = int.Parse( type.GetAttribute( XML_EXTERNAL_DEVICETYPE_ID, "") );
        int categoryId           = int.Parse( type.GetAttribute( XML_EXTERNAL_DEVICETYPE_CATEGORYID, ""));
        String fwId              = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_FWID, "") ;
        String sType             = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_TYPE, "");
        String description       = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_DESCRIPTION, "");
        String min               = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_MIN, "");
        String max               = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_MAX, "");
        String uom               = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_UOM, "");
        String sFunction         = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_FUNCTION, "");
        String sQuantities       = type.GetAttribute( XML_EXTERNAL_DEVICETYPE_QUANTITIES, "");
        IMappedChannelInfo mappedChInfos = pLoadMappedChInfos(type);

        IExternalDeviceType extDevType     = null;
        eExternalInputType  eInputType     = eExternalInputType.eUndefined;
        
        // Matches the Function text exactly and case-sensitively; any other value, including a
        // missing attribute, leaves eUndefined.
        switch (sFunction)
        {
          case "Linear":
            eInputType = eExternalInputType.Linear;
            break;
           case "Square Root":
            eInputType = eExternalInputType.eSquareRoot;
            break;
          case "Suppression":
            eInputType = eExternalInputType.Suppression;
            break;
          case "Resistive":
            eInputType = eExternalInputType.Resistive;
            break;
        }
        
        IExternalDeviceCategory cat = m_repository.GetExternalDeviceCategory(categoryId);
        
        // Analog input channels get AnalogInputExternalDeviceType with the FWID and measured
        // quantities. Other analog channels get AnalogExternalDeviceType with the FWID only.
        // Digital or untyped channels get the plain ExternalDeviceType, and FWID is never parsed
        // for them.
        if( mappedChInfos.Type == eChannelType.Analog )
        {
          int iFwId = int.Parse( fwId );
                    
          if( mappedChInfos.Direction == eChannelDirection.Input )
          {
            List<IQuantity> quantities = new List<IQuantity>();
            // MeasuredQuantitiesIDs is a comma-separated list of quantity IDs resolved through
            // UoMManager. For example, "3,7" adds GetQuantity(3) and then GetQuantity(7), in that
            // order; an empty or missing attribute gives an empty list.
            if(!String.IsNullOrEmpty(sQuantities))
            {
              String[] aQuantities = sQuantities.Split(',');
              foreach( String sQuantity in aQuantities )
              {
                quantities.Add( UoMManager.GetInstance().GetQuantity( int.Parse(sQuantity)) );
              }
            }
            extDevType = new AnalogInputExternalDeviceType(  id, iFwId, cat, description,  mappedChInfos, quantities, eInputType );
          }
          else
          {
            extDevType = new AnalogExternalDeviceType( id, iFwId, cat, description, mappedChInfos);
          }
        }
        else
        {
          extDevType = new ExternalDeviceType( id, cat, description, mappedChInfos);
        }
        m_repository.AddExternalDeviceType( extDevType );
      }
    }
    
    /// <summary>
    /// Converts the MappedChannelsInfos child of a type element from its text codes into a
    /// MappedChannelInfos, and returns null when that child is absent.
    /// </summary>
    private IMappedChannelInfo pLoadMappedChInfos( XPathNavigator type )
    {
      IMappedChannelInfo mappedChInfos = null;
      XPathNavigator obj = type.SelectSingleNode( XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS );
      if( obj != null )
      {
        String minNumCh   = obj.GetAttribute( XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_MINNUMCH, "" );
        String maxNumCh   = obj.GetAttribute( XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_MAXNUMCH, "" );
        // MaxNumCh is required, while MinNumCh defaults to it: MaxNumCh="4" with no MinNumCh gives
        // a fixed range of 4 to 4 channels.
        int iMaxNumCh     = int.Parse( maxNumCh );
        int iMinNumCh     = iMaxNumCh;
        if( !String.IsNullOrEmpty(minNumCh))
        {
          iMinNumCh = int.Parse( minNumCh );
        }
        String sType      = obj.GetAttribute( XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_TYPE, "");
        String sDirection = obj.GetAttribute( XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_DIRECTION, "");
        String sCircuits  = obj.GetAttribute( XML_EXTERNAL_DEVICETYPE_MAPPEDCHANNELSINFOS_CIRCUIT, "");
        List<eCircuitType> circuits = new List<eCircuitType>();
        if( !String.IsNullOrEmpty( sCircuits ) )
        {
          // Tokens are split on commas without trimming, so only exact matches count. "T,R" gives
          // eT and eR, while "T, R" keeps eT and silently drops " R", just as it drops unknown
          // names.
          String[] aCircs = sCircuits.Split(',');
          foreach( String sCirc in aCircs )
          {
            switch( sCirc )
            {
              case "Switch":
                circuits.Add( eCircuitType.Switch );
                break;
              case "Counter":
                circuits.Add( eCircuitType.Counter );
                break;
              case "T":
                circuits.Add( eCircuitType.eT );
                break;
              case "R":
                circuits.Add( eCircuitType.eR );
                break;     
              case "HPR":
                circuits.Add( eCircuitType.eHPR );
                break;     
              case "IR":
                circuits.Add( eCircuitType.eIR );
                break;  
              case "FSR":
                circuits.Add( eCircuitType.eFSR );
                break;   
            }                      
          }
        }
        
        // Direction accepts "I" or "O" and type accepts "A" or "D"; any other value, including an
        // empty attribute, stays eNone.
        eChannelDirection eDirection = eChannelDirection.eNone;
        switch( sDirection )
        {
          case "I":
            eDirection = eChannelDirection.Input;
            break;
          case "O":
            eDirection = eChannelDirection.Output;
            break;
        }
        
        eChannelType eType = eChannelType.eNone;
        switch( sType )
        {
          case "A":
            eType = eChannelType.Analog;
            break;
          case "D":
            eType = eChannelType.Digital;
            break;
        }
        mappedChInfos = new MappedChannelInfos( circuits, eDirection, eType, iMinNumCh, iMaxNumCh );
      }
      return mappedChInfos;
    }

  }

}
