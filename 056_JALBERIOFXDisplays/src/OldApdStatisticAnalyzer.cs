/*
 * Works out which measurement system each numeric representation of a display should use. It goes
 * through every info point whose IPType is '3', resolves the primary and secondary conversion
 * functions of each one through the shared OldDisplayInfos mapping and the UoMManager singleton,
 * and counts how often each system is returned. The most frequent system wins for each
 * representation. If both winners are the same, the secondary is moved to a different system.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Displays
{
    internal class OldApdStatisticAnalyzer
    {
        /// <summary>
        /// Display element whose PageGroups/PageGroup/Pages/Page/InfoPoints tree is searched for
        /// info points.
        /// </summary>
        private XmlElement _displayEl;
        /// <summary>
        /// Turns old conversion-function keys into new IDs for each conversion lookup.
        /// </summary>
        private OldDisplayInfos _oldDisplayMapper;

        internal OldApdStatisticAnalyzer(XmlElement displayEl, OldDisplayInfos oldDisplayMapper)
        {
            _displayEl = displayEl;
            _oldDisplayMapper = oldDisplayMapper;
        }

        /// <summary>
        /// Returns a dictionary with exactly two entries, Primary and Secondary. Each tally array
        /// has one slot per name of eMeasureSystem, so each enum value cast to int must be lower
        /// than that count.
        /// </summary>
        public IDictionary<NumericRepresentations, eMeasureSystem> GetUoMSystems()
        {
            int[] priArray = new int[Enum.GetNames(typeof(eMeasureSystem)).Length];
            int[] secArray = new int[Enum.GetNames(typeof(eMeasureSystem)).Length];
            IDictionary<NumericRepresentations, eMeasureSystem> res = new Dictionary<NumericRepresentations, eMeasureSystem>();

            XmlNodeList ips = _displayEl.SelectNodes("PageGroups/PageGroup/Pages/Page/InfoPoints/IP[@IPType='3']");
            foreach (XmlNode node in ips)
            {
                XmlElement primaryNode = (XmlElement)node.SelectSingleNode("Primary/AssConvFunction");
                IList<eMeasureSystem> priUoMSystems = GetUoMSystems(primaryNode);
                // A conversion function that maps to three or more systems is not counted. For
                // example, a result of {SI} adds one to the SI slot, while a result of {SI, US,
                // UK} adds nothing.
                if (priUoMSystems.Count < 3)
                {
                    foreach (eMeasureSystem item in priUoMSystems)
                    {
                        priArray[(int)item]++;
                    }
                }
                // The info point must have a Secondary/AssConvFunction element, just as it must
                // have a Primary one. A missing element reaches GetAttribute as null.
                XmlElement secondaryNode = (XmlElement)node.SelectSingleNode("Secondary/AssConvFunction");
                IList<eMeasureSystem> secUoMSystems = GetUoMSystems(secondaryNode);
                if (secUoMSystems.Count < 3)
                {
                    foreach (eMeasureSystem item in secUoMSystems)
                    {
                        secArray[(int)item]++;
                    }
                }
            }
            
            eMeasureSystem priValue = (eMeasureSystem)GetMaxIndex(priArray);
            eMeasureSystem secValue = (eMeasureSystem)GetMaxIndex(secArray);
            // A tie on a single system is broken so that the secondary differs from the primary:
            // SI moves the secondary to US, and US or UK moves it to SI. Any other value leaves
            // the two equal.
            if (priValue == secValue)
            {
                switch (priValue)
                {
                    case eMeasureSystem.SI:
                        secValue = eMeasureSystem.US;
                        break;
                    case eMeasureSystem.US:
                        secValue = eMeasureSystem.SI;
                        break;
                    case eMeasureSystem.UK:
                        secValue = eMeasureSystem.SI;
                        break;
                }
            }
            res.Add(NumericRepresentations.Primary, priValue);
            res.Add(NumericRepresentations.Secondary, secValue);
            return res;
        }

        /// <summary>
        /// Returns the first index that holds the largest count, so a tie goes to the lower index.
        /// If every count is zero, it returns 0, because 0 &gt; -1. It returns -1 only for an empty
        /// array.
        /// </summary>
        private int GetMaxIndex(int[] array)
        {
            int max = -1;
            int index = -1;
            for(int i = 0; i < array.Length; i++)
            {
                if (array[i] > max)
                {
                    max = array[i];
                    index = i;
                }
            }
            return index;
        }

        /// <summary>
        /// Builds the mapping key as "ConvFnParentKey+ConvFnKey". The domain number is the parent
        /// key without its first character, so "D12" gives 12. An empty or non-numeric remainder
        /// makes int.Parse or Substring throw.
        /// </summary>
        private IList<eMeasureSystem> GetUoMSystems(XmlElement oldApdElement)
        {
            string parentKey = oldApdElement.GetAttribute("ConvFnParentKey");
            string key = oldApdElement.GetAttribute("ConvFnKey");
            string l = parentKey + "+" + key;
            int convFn = _oldDisplayMapper.GetConversionFunction(l);
            int domain = int.Parse(parentKey.Substring(1));

            IList<eMeasureSystem> targetUoMList = new List<eMeasureSystem>();

            targetUoMList = JALBERIO.Common.UoM.UoMManager.GetInstance().GetMeasurementSystem(domain, convFn);
            return targetUoMList;
        }
    }
}
