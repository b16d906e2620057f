using System;
using System.Linq;
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;

using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Objects.Factories
{
public class ObjectFactoryHelper
{
  public static void SetTypes(BehaviorAttribute typeAtt, IEnumerable<IOutput> outs)
  {
    var typeBuilder = TypeBuilder.GetInstance();
    if (typeAtt != null && outs != null)
    {
      // The behavior attribute's current value, as a string, selects the new type for every
      // type-dependent output.
      var numTypeVal = typeAtt.CurrentState().Value.ToString();
      var newType = typeBuilder.Build(numTypeVal);
      foreach (Output outAtt in outs)
      {
      if (outAtt.IsTypeDependent)
      {
        outAtt.UpdateType(newType);
      }
      }
      //Set offsets
      SetOffset(outs);
    }
  }

  /// <summary>
  /// Set offset of inputs and attributes, ordered by their position.
  /// </summary>
  /// <param name="inps"></param>
  /// <param name="atts"></param>
  public static void SetOffset(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IInput> inps, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IAttribute> atts)
  {
  //Set init position of inp&output
  short startOutIn = 0;

  //NOTE: we need an array (fixed size) to sort inps&outs by position.
  int numInps = 0;
  // Only attributes with firmware info take a slot, while every input takes one whether or not it
  // has a position.
  int numAtts = 0;

  if (inps != null)
  {
    numInps = inps.Count;
  }
  else
  {
    numInps = 0;
  }

  if (atts != null)
  {
    foreach (ObjectItem att in atts)
    {
    if (att.FWInfo != null)
    {
      numAtts++;
    }
    }
  }

  //We first sort attributes and inps&outs
  var auxArray = new ObjectItem[numInps + numAtts];
  //We want to sort array of types by position not by Name!!

  if (inps != null)
  {
    foreach (ObjectItem objItem in inps)
    {
      // Positions are 1-based; a position of 0 or less leaves the item without an offset.
      // Positions must be unique and no greater than the slot count, or an item is overwritten or
      // the index goes out of range.
      if (objItem.FWInfo.Position > 0)
      {
        auxArray[objItem.FWInfo.Position - 1] = objItem;
      }
    }
  }
  if (atts != null)
  {
    foreach (ObjectItem objItem in atts)
    {
    if (objItem.FWInfo != null)
    {
      if (objItem.FWInfo.Position > 0)
      {
        auxArray[objItem.FWInfo.Position - 1] = objItem;
      }
    }
    }
  }

  //Set offset in FW elements (inputs and Attributtes) in fw profile
  startOutIn = 0; 
  int posFWInfo = 0;

  // Offsets pack items by position. For example sizes 2, 4, 1 at positions 1..3 give offsets 0, 2,
  // 6. Empty slots are skipped without consuming space.
  for (posFWInfo = 0; posFWInfo <= auxArray.GetLength(0) - 1; posFWInfo++)
  {
    var currObjItem = auxArray[posFWInfo];
    if (currObjItem != null)
    {
      (currObjItem.FWInfo as FWInfo).SetOffset(startOutIn);
      // The running offset is a short, so a total over 32767 wraps to negative.
      startOutIn = (short)(startOutIn + currObjItem.FWInfo.Size);
    }
  }
  }


  /// <summary>
  /// Set offset of outputs, grouped by their firmware database type (DDB, SDB and ADB).
  /// </summary>
  /// <param name="outs"></param>
  public static void SetOffset(IEnumerable<IOutput> outs)
  {
  // Each firmware type DDB, SDB and ADB is counted and laid out separately, so each type's offsets
  // start at 0.
  int cntDI = 0;
  int cntDO = 0;
  int cntAI = 0;
  int startDI = 1;
  int startDO = 1;
  int startAI = 1;


  if (outs != null)
  {
    foreach (Output objItem in outs)
    {
    if (objItem.FWInfo.Type == eFwDBType.DDB)
    {
      cntDI++;
      // This records min(position, 1) over all items seen of that type, so it is 1 when every
      // position is positive and the lowest position otherwise; this decides between 1-based
      // and 0-based indexing.
      startDI = Math.Min(startDI, (int)objItem.FWInfo.Position);
    }
    else if (objItem.FWInfo.Type == eFwDBType.SDB)
    {
      cntDO++;
      startDO = Math.Min(startDO, (int)objItem.FWInfo.Position);
    }
    else if (objItem.FWInfo.Type == eFwDBType.ADB)
    {
      cntAI++;
      startAI = Math.Min(startAI, (int)objItem.FWInfo.Position);
    }
    }
   
    SetOffsetOuts(outs, eFwDBType.DDB, cntDI, startDI);
    SetOffsetOuts(outs, eFwDBType.SDB, cntDO, startDO);
    SetOffsetOuts(outs, eFwDBType.ADB, cntAI, startAI);
  }
  }

  public static void SetOffsetOuts(IEnumerable<IOutput> outs, eFwDBType dbType, int numOuts, int startIndex)
  {
  if (numOuts > 0)
  {
    var auxArray = new Output[numOuts];
    //We want to sort array of outputs by position not by Name!!
    foreach (Output objItem in outs)
    {
      if (objItem.FWInfo.Type == dbType)
      {
      if (startIndex == 1)
      {
        // With 1-based positions 1..n map to slots 0..n-1; otherwise positions must run 0..n-1.
        // Gaps or duplicates leave a null slot, which throws below.
        auxArray[objItem.FWInfo.Position - 1] = objItem;
      }
      else
      {
        auxArray[(int)objItem.FWInfo.Position] = objItem;
      }
      }
    }

    //Set offset in FW elements (output) in profile
    short startOutPos = 0;
    // Unlike the input layout, every slot must be filled, since no null check is made.
    for (int posFWInfo = 0; posFWInfo <= auxArray.GetLength(0) - 1; posFWInfo ++)
    {
        var currObjItem = auxArray[posFWInfo];
        (currObjItem.FWInfo as FWInfo).SetOffset(startOutPos);
        startOutPos = (short)(startOutPos + currObjItem.FWInfo.Size);
    }
  }
  }


  /// <summary>
  /// Set super conducted formula and conditional list of inputItem. If formulas has type dependency
  /// then all the formulas is rearranged dynamically in order to achieve compatibility. 
  /// </summary>
  /// <param name="behavAtt"></param>
  /// <param name="inps"></param>
  /// <param name="atts"></param>
  public static void SetCompList(BehaviorAttribute behavAtt, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IInput> inps, Attributes atts)
  {
  if (inps != null)
  {
    foreach (Input inputItem in inps)
    {
    if (inputItem.IsTypeDependent)
    {
      //Update supercond formula and compatibilityList
      if (behavAtt != null)
      {
      // The behavior attribute's value is passed as a float in string form, such as "2", to
      // rebuild each type-dependent input's compatibility list.
      inputItem.UpdateCompatibilityList(behavAtt.Value.ToSingle().ToString());
      }
    }
    }
    //Calculate the offset taking account the supercond formulas
    SetOffset(inps, atts);
  }
  }
 }
}
