using System.Collections.Generic;

namespace JALBERIO.Common.Types
{
  /// <summary>
  /// A List of ENUM and DECIMAL derived classes which has an indexer
  /// </summary>
  [System.Serializable]
  public class VariableTypes : List<IType>
  {
    public VariableTypes() : base() { }
    public VariableTypes(IEnumerable<IType> innerList)
      : base(innerList)
    { }

    /// <summary>
    /// Returns the first type whose Name matches, or null if none does.
    /// </summary>
    public IType this[string name]
    {
      get
      {
        return this.Find(delegate(IType t) { return (t.Name == name); });
      }
    }

    public IType GetItem(string ID)
    {
      return this.Find(delegate(IType t) { return (t.ID == ID); });
    }
    /// <summary>
    /// Output is comma-separated NumericIDs with no trailing comma, for example "1,2,3". An empty
    /// list returns an empty string, and every item must be castable to Type.
    /// </summary>
    public override string ToString()
    {
      System.Text.StringBuilder sb = new System.Text.StringBuilder();
      if (base.Count == 0)
        return sb.ToString();
      
      for (int i = 0; i <= base.Count -2; i++)
      {
        Type type = (Type)base[i];
        sb.Append(type.NumericID + ",");
      }
      Type ytype = (Type)base[base.Count -1];
      sb.Append(ytype.NumericID);
      
      return sb.ToString();
    }
    
    /// <summary>
    /// Appends to any existing items rather than replacing them. Each ID is passed to the builder
    /// untrimmed, so "1, 2" sends " 2".
    /// </summary>
    public void Parse(string typeIDs)
    {
      string[] IDarray = typeIDs.Split(",".ToCharArray());
      TypeBuilder tb = TypeBuilder.GetInstance();
      for(int i=0; i<=IDarray.Length-1; i++)
      {
        string ID = IDarray[i];
        base.Add(tb.Build(ID));
      }
    }
  }
}
