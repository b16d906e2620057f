/*
 * Sorts FXBACnetProperty lists and IFXBACnetObject lists in place, using one private comparer that
 * implements both comparisons. Properties are ordered by ascending UIOrder. Objects put Device
 * first, then other types by ascending enum value, and within one type by ascending identifier.
 * Equal keys compare as 0, and List.Sort is not stable, so ties can come out in any order.
 */
namespace JALBERIO.FX.Profiles.BACnet.Utility
{
  using System;
  using System.Collections.Generic;
  using Values;
  using JALBERIO.Common.Objects;
  using JALBERIO.Common.Utilities;
  using JALBERIO.Common.Items;
  using JALBERIO.Common.Types;
  using JALBERIO.Common.UoM;
  using JALBERIO.BACnet.Core;



  using JALBERIO.Common.Exceptions;
  using JALBERIO.Common.Network;
  using JALBERIO.Common.Application;
  using JALBERIO.FX.Profiles.BACnet.Interfaces;

  public class SortUtility
  {
    #region Specific Sorting Methods

    public static void SortByVisualizationOrder(List<FXBACnetProperty> list)
    {
      list.Sort(new BACnetElementComparer());
    }

    public static void SortByVisualizationOrder(List<IFXBACnetObject> list)
    {
      list.Sort(new BACnetElementComparer());
    }

    #endregion
    // CLASSES

    #region Sorting Classes
    private class BACnetElementComparer : IComparer<FXBACnetProperty>, IComparer<IFXBACnetObject>
    {
      public int Compare(FXBACnetProperty x, FXBACnetProperty y)
      {
        int returnValue = 0;

        if (x.GenericQualifiers.UIOrder != y.GenericQualifiers.UIOrder)
        {
          if (x.GenericQualifiers.UIOrder > y.GenericQualifiers.UIOrder)
          {
            returnValue = 1;
          }
          else
          {
            returnValue = -1;
          }
        }

        return returnValue;
      }

      public int Compare(IFXBACnetObject x, IFXBACnetObject y)
      {
        int returnValue = 0;

        if (x.Type != y.Type)
        {
          // For example, x Device against y of another type gives -1, and the reverse gives 1. Two
          // non-Device types with integer values 5 and 3 give 1, because 5 is larger.
          if (x.Type != eBACnetObjectTypes.Device && (y.Type == eBACnetObjectTypes.Device || (int)x.Type > (int)y.Type))
          {
            returnValue = 1;
          }
          else
          {
            returnValue = -1;
          }
        }
        else
        {
          if (x.Identifier != y.Identifier)
          {
            if (x.Identifier > y.Identifier)
            {
              returnValue = 1;
            }
            else
            {
              returnValue = -1;
            }
          }
        }

        return returnValue;
      }
    }
    #endregion
  }
}
