/*
 * Helper operations over LON profile data: LON index maxima and compaction, resource index
 * assignment, lookups of heartbeat, min send time, COV and tuning CPs, self documentation
 * building, name and self documentation uniqueness, and conversion between a measurement system
 * and internal values. ILONFactory.CreateLONProfileHelper takes a profile and measurement system,
 * so most methods here need no profile argument.
 */
using System.Collections.Generic;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Network.LON
{
    public interface ILONProfileHelper
    {
        int GetLonIndexMaxValueCPs ();
        int GetLonIndexMaxValueNVs ();
        void AssignResourceIndex ();
        ILONTuningCP GetReceiveHeartBeatVariable();
        ILONTuningCP GetSendHeartBeatVariable ();
        ILONTuningCP GetMinSendTimeVariable ();

        IList<ILONTuningCP> GetLONNetworkTuningCPList ();
        string CalculateLONNameUnique(ILONNetworkItem networkItem);
        /// <summary>
        /// Overloads on NV and CP: a variable typed as the base ILONNetworkItem matches neither and
        /// fails to compile, while an ILONTuningCP binds to the CP overload.
        /// </summary>
        int GetLONSystemItemPosition(ILONNetworkNV oLonNVToFind);
        int GetLONSystemItemPosition(ILONNetworkCP oLonCPToFind);


        void CompactLonIndexes ();

        ILONNetworkItem GetLONNetworkItemFromPointKey (string pointKey);

        bool IsNVSelfDocUnique(ILONNetworkNV oLonNV);

        /// <summary>
        /// The out parameter must be assigned by any implementation even when false is returned, so
        /// callers should read it only after a true result.
        /// </summary>
        bool MustCreateLonCPMinSendTime (out ILONNetworkCP oLonCPMinSendTime);
        ILONTuningCP GetCovFromName(string strName);
        ILONTuningCP GetTuningNetworkItemFromName (string name);

        /// <summary>
        /// Like GetLONSystemItemPosition, these overloads pick NV or CP at compile time from the
        /// argument's declared type.
        /// </summary>
        string BuildSelfDocumentation (ILONNetworkNV item);
        string BuildSelfDocumentation (ILONNetworkCP item);
        bool IsCOV (ILONNetworkItem oLonItem);
        bool HasMemberIndex (ILONNetworkItem oILonItem);
        /// <summary>
        /// Unlike BuildSelfDocumentation, this takes an ILONProfile argument explicitly.
        /// </summary>
        string CalculateNVSelfDoc(ILONNetworkNV oLonNV, ILONProfile oLONProfile);

        bool IsReceiveHeartBeat(ILONNetworkItem oLonItem);

        bool IsCPMinSenTime(ILONNetworkItem oLonItem);
        
        /// <summary>
        /// The two conversions differ in signature: this one takes a raw double, the reverse one an
        /// INumericValue; both return double.
        /// </summary>
        double ConvertFromMeasureSystemToInternalValue (eMeasureSystem measureSystem, INumericType type, double value);

        double ConvertFromInternalValueToMeasureSystem(eMeasureSystem measureSystem, INumericType type, INumericValue value);

        int GetFunctBlockPosFromSelfDoc(string strSelfDoc);
    }
}
