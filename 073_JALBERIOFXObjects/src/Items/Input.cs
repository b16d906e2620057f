/*
 * Models an object input whose type and value come from what it is connected to. GetTypeInfo and
 * GetValue follow the connection to its root source and return null when the input is unconnected.
 * Its compatibility list is either parsed from a comma-separated string or computed from its
 * targets as the types that all of them accept.
 */
using System;
using System.Linq;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class Input : ObjectItem, IInput
    {
        private bool mbIsExtended;
        private bool mbTypeDependent;

        public Input(string name, bool visible, string compLst, bool mandatory)
            : this(name, visible, null, mandatory, null, false, false)
        {
            // The parsed string list replaces the null that was passed down to the main
            // constructor.
            this.moVarTypeIDs = pBuildCompList(compLst);
        }

        public Input(string name, bool visible, string compLst, bool mandatory, IFwInfo fwInfo, bool typeDependent)
            : this(name, visible, null, mandatory, fwInfo, typeDependent, false)
        {
            this.moVarTypeIDs = pBuildCompList(compLst);
        }

        public Input(string name, bool visible, ITypeInfoList compLst, bool mandatory, IFwInfo fwInfo, bool typeDependent, bool bIsExtended)
            : base(name, null, visible, fwInfo, mandatory, name)
        {
            this.moVarTypeIDs = compLst;
            this.mbTypeDependent = typeDependent;
            this.mbIsExtended = bIsExtended;
        }

        public void CalculateCompList()
        {
            this.moVarTypeIDs = pCalculateCompList();
        }

        public void UpdateCompatibilityList(string compList)
        {
            this.moVarTypeIDs = pBuildCompList(compList);
        }

        public bool IsExtended
        {
            get
            {
                // Extended is judged from the FW size, not from the bIsExtended flag the
                // constructor stores. Size 2 gives false, size 3 gives true, any other size
                // throws, and a missing FWInfo counts as size 2.
                IFwInfo fwInfo = this.FWInfo;
                byte Size = fwInfo != null ? fwInfo.Size : (byte)2;

                switch (Size)
                {
                    case 2:
                        return false;

                    case 3:
                        return true;

                    default:
                        throw new Exception("Class Input, IsExtended Property: Size illegal");
                }
            }
        }

        public bool IsTypeDependent
        {
            get { return mbTypeDependent; }
        }

        public ISimulableContext GetFWContext()
        {
            return null;
        }

        public IType GetTypeInfo()
        {
            if (this.IsConnected)
            {
                // The type is taken from the root source found through the connection chain, not
                // from the directly connected item.
                IApplicationItem oSrcItem = Connector.GetRootSource((IInput)this);
                return oSrcItem.Type;
            }
            return null;
        }

        public IValue GetValue()
        {
            if (this.IsConnected)
            {
                IApplicationItem oSrcItem = Connector.GetRootSource((IInput)this);
                return oSrcItem.Value;
            }
            return null;
        }

        public void UpdateValue(IValue oVal)
        {
        }

        public override JALBERIO.Common.Items.eDirection Direction
        {
            get { return JALBERIO.Common.Items.eDirection.Input; }
        }

        public override eItemCategory ItemCategory
        {
            get { return eItemCategory.IC_INPUT_IO; }
        }
        private ITypeInfoList pBuildCompList(string list)
        {
            // A null string gives a null list, while an empty string gives a list with one empty
            // entry because Split returns one element; spaces around commas are kept.
            if (list == null)
                return null;

            ITypeInfoList ioCompList = new TypeInfoList();
            string[] sa = list.Split(new char[] { ',' });
            for (int i = 0; i <= sa.GetUpperBound(0); i++)
                ioCompList.Add(sa[i]);
            return ioCompList;
        }

        /// <summary>
        /// With several targets the result is their intersection, built by testing each type of the
        /// shortest list against every target; for example, targets accepting {1,2,3} and {2,3}
        /// yield {2,3}. A single target's own list is returned as it is, and no targets give null.
        /// </summary>
        private ITypeInfoList pCalculateCompList()
        {
            ITypeInfoList oRes = new TypeInfoList();
            if (this.Targets.Count > 0)
            {
                if (this.Targets.Count > 1)
                {
                    bool bFounded;
                    ITypeInfoList oMinTargets;

                    oMinTargets = this.Targets[0].CompatibleList;
                    foreach (ITarget oTarget in this.Targets)
                        if (oTarget.CompatibleList.Count < oMinTargets.Count)
                            oMinTargets = oTarget.CompatibleList;

                    foreach (ITypeInfo oType in oMinTargets)
                    {
                        bFounded = true;
                        foreach (ITarget oTrgt in this.Targets)
                            if (!oTrgt.CompatibleList.ContainsType(oType.Id.ToString()))
                            {
                                bFounded = false;
                                break;
                            }
                        if (bFounded)
                            oRes.Add(oType.Id.ToString());
                    }
                }
                else
                    oRes = this.Targets[0].CompatibleList;

                return oRes;
            }

            else
                return null;
        }
    }
}
