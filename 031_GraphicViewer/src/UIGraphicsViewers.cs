/*
 * Holds UIGraphicViewer instances in the inherited inner list. Both removal methods dispose a
 * viewer before dropping it from the list. Lookup by name returns the matching viewer, or null if
 * none matches.
 */
#region Using
using System;

#endregion

namespace GraphicViewer
{
    #region UIGraphicsViewers
    public class UIGraphicsViewers : JALBERIO.Common.Collections.SyncronizedCollection
    {
        #region Function(s)
        public void Add(UIGraphicViewer UIGraphics)
        {
            InnerList.Add(UIGraphics);
        }
        public void Remove(UIGraphicViewer UIGraphics)
        {
            // A null argument is ignored, so nothing is disposed or removed.
            if(UIGraphics != null)
            {
                UIGraphics.Dispose();
                InnerList.Remove(UIGraphics);
            }
        }
        public void Remove(int idx)
        {
            // Indices outside the list, including negative ones, are silently ignored.
            if(idx > -1 && idx < InnerList.Count)
            {
                ((UIGraphicViewer)InnerList[idx]).Dispose();
                InnerList.RemoveAt(idx);
            }			
        }
        public UIGraphicViewer GetItemByName(string Name)
        {
            // The name comparison is culture-sensitive and case-sensitive, and the first matching
            // viewer is returned.
            foreach(UIGraphicViewer uiGraphics in this)
                if(0 == String.Compare(uiGraphics.Name,Name))
                    return uiGraphics;
            
            return null;
        }
        #endregion // Function(s)
    }
    #endregion // UIGraphicsViewers
}
