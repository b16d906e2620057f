/*
 * Loads type defaults from an XML file into a shared dictionary keyed by type ID string, then
 * answers lookups and ordering requests against it. CreateInstance must run first: it builds the
 * single instance, whose constructor reads the file named by DBConnections, and GetInstance
 * returns null until then. When an ID is not in the file, lookups fall back to new TypeInfo
 * entries with a priority of 9000000 or more. The GetFilteredList overloads resolve a set of IDs
 * and sort them by ascending Priority, and the GetFirstType overloads return the ID at the head of
 * that sorted list.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;
using JALBERIO.Common;

namespace JALBERIO.Common.Types
{
  #region TypeDefaultManager
  /// <summary>
  /// This class needs to check if a given type (Id)
  /// is present in the File. If it is present, the related info is
  /// stored and given when the Type information is requested, else
  /// an instance of TypeInfo will be constructed using the Type Id
  /// and preset typedefaults which are given the least Priority.
  /// </summary>
  public class TypeDefaultManager
  {
    private static TypeDefaultManager _theInstance = null;
    /// <summary>
    /// Static, but filled only by the instance constructor, so it is null until CreateInstance
    /// runs; GetTypeInfo also adds fallback entries to it.
    /// </summary>
    private static IDictionary<string, ITypeInfo> _innerDictionary;
    private TypeDefaultManager()
    {
      string filePath = DBConnections.GetInstance().TypeDefaultsFile;
      XmlDocument doc = new XmlDocument();
      doc.Load(filePath);
      XPathNavigator nav = doc.CreateNavigator();
      _innerDictionary = new Dictionary<string, ITypeInfo>();
      // Each TYPES/TYPE element needs numeric ID and Priority attributes, since int.Parse throws
      // on a missing or non-numeric value, and a repeated ID makes Dictionary.Add throw; a missing
      // States attribute reads as an empty string.
      XPathNodeIterator nodeIterator = nav.Select("TYPES/TYPE");
      while (nodeIterator.MoveNext())
      {
        string id = nodeIterator.Current.GetAttribute("ID", "");
        string priority = nodeIterator.Current.GetAttribute("Priority", "");
        string states = nodeIterator.Current.GetAttribute("States", "");
        _innerDictionary.Add(id, 
          new TypeInfo(int.Parse(id), int.Parse(priority), states));
      }
    }

    public static TypeDefaultManager CreateInstance()
    {
      // Later calls return the existing instance without reading the file again.
      if(_theInstance == null)
      {
        _theInstance = new TypeDefaultManager();
      }
      return _theInstance;
    }

    public static TypeDefaultManager GetInstance()
    {
      return _theInstance;
    }

    public static bool IsInstantiated
    {
      get { return (_theInstance != null); }
    }

    /// <summary>
    /// Indexer to return the TypeInfo on the basis of the Type Id 
    /// given as the key.
    /// </summary>
    public ITypeInfo this[string key] { get { return _innerDictionary[key]; } }

    public ITypeInfo GetTypeInfo(string id)
    {
      ITypeInfo info = null;
      // On a miss the fallback entry is stored, so later calls to this method and to the indexer
      // return the same object.
      _innerDictionary.TryGetValue(id, out info);
      if (info == null)
      {
        info = new TypeInfo(int.Parse(id), 9000000, "");
        _innerDictionary.Add(id, info);
      }
      return info;
    }
    public IEnumerable<ITypeInfo> GetFilteredList(ITypeInfoList filterTypeList)
    {
      List<ITypeInfo> oTypeList = new List<ITypeInfo>(filterTypeList.Count);
      ITypeInfo oTemp = null;
      int i = 0;
      foreach (ITypeInfo oInfo in filterTypeList)
      {
        // TryGetValue writes null on a miss, so oTemp never carries over the previous element's
        // result.
        _innerDictionary.TryGetValue(oInfo.Id.ToString(), out oTemp);
        if (oTemp == null)
        {
          // Here i advances only on misses, so unknown IDs get 9000000, 9000001 and so on in input
          // order and keep that order after sorting; these entries are not added to the
          // dictionary.
          oTemp = new TypeInfo(oInfo.Id, 9000000 + (i++), ""); //default type id
        }
        oTypeList.Add(oTemp);
      }
      // The entries come from the dictionary or are new TypeInfo objects, so Sort uses
      // TypeInfo.CompareTo and orders them by ascending Priority.
      oTypeList.Sort();
      return oTypeList;
    }

    public IEnumerable<ITypeInfo> GetFilteredList(string compatibleSNVTs)
    {
      // For example, "12, 7" splits into "12" and " 7", which are trimmed before lookup; if
      // neither is known, i is the position, so they get 9000000 and 9000001 and 12 sorts first.
      string[] oArray = compatibleSNVTs.Split(new char[] { ',' });

      int noOfElements = oArray.Length;
      List<ITypeInfo> oTypeList = new List<ITypeInfo>(noOfElements);
      ITypeInfo oTemp = null;

      for (int i = 0; i < noOfElements; i++)
      {
        string value = oArray[i].Trim();
        _innerDictionary.TryGetValue(value, out oTemp);
        if (oTemp == null)
        {
          oTemp = new TypeInfo(int.Parse(value), 9000000 + i, ""); //default type id
        }
        oTypeList.Add(oTemp);
      }
      oTypeList.Sort();
      return oTypeList;
    }
    public IEnumerable<ITypeInfo> GetFilteredList(IList<string> oTypeList)
    {
      int noOfElements = oTypeList.Count;
      List<ITypeInfo> oFilteredList = new List<ITypeInfo>(noOfElements);
      ITypeInfo oTemp = null;

      for (int i = 0; i < noOfElements; i++)
      {

        string value = oTypeList[i].Trim();

        _innerDictionary.TryGetValue(value, out oTemp);
        if (oTemp == null)
        {
          oTemp = new TypeInfo(int.Parse(value), 9000000 + i, ""); //default type id
        }
        oFilteredList.Add(oTemp);
      }
      oFilteredList.Sort();
      return oFilteredList;
    }

    public string GetFirstType(string compatibleSNVTs)
    {
      List<ITypeInfo> oTypeList = (List<ITypeInfo>)GetFilteredList(compatibleSNVTs);
      string typeId = null;
      if (oTypeList != null)
      {
        // The head of the sorted list is the entry with the smallest Priority value.
        typeId = oTypeList[0].Id.ToString();
      }
      return typeId;
    }

    public string GetFirstType(IList<string> oTypeList)
    {
      List<ITypeInfo> oTempTypeInfoList = (List<ITypeInfo>)GetFilteredList(oTypeList);
      string typeId = null;
      if (oTempTypeInfoList != null && oTempTypeInfoList.Count > 0)
      {
        typeId = oTempTypeInfoList[0].Id.ToString();
      }
      return typeId;
    }

    public string GetFirstType(ITypeInfoList filterTypeList)
    {
      List<ITypeInfo> oTypeList = (List<ITypeInfo>)GetFilteredList(filterTypeList);
      string typeId = null;
      if (oTypeList != null && oTypeList.Count > 0)
      {
        typeId = oTypeList[0].Id.ToString();
      }
      return typeId;
    }
  }
  #endregion
}
