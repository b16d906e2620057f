using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common.Network.LON
{
	/// <summary>
	/// Common fields of LON network variables and configuration properties.
	/// </summary>
	public interface ILONNetworkItem
	{
        // Property to get/set the name of the network Item
		string Name
		{get; set;}

        string SelfDocumentation
		{get; set;}

        // Property to get/set the associated NetworkItem. Null if the LONItem is system
        INetworkItem NetworkItem
		{get; set;}

        // Property to get/set the type of the ILONNetworkCP
        IType Type
		{get; set;}

        // Property to get/set the value of the ILONNetworkCP
        IValue Value
		{get; set;}

        // Property to get/set the direction
        eDirection Direction
		{get; set;}

        // Property to get/set is permanent
        bool IsPermanent
		{get; set;}

        // Property to get/set the applicability (Decicve or Functional Block)
        eLONApplicability Applicability
		{get; set;}

        // Property to get/set the Functional Block
        ILONFunctionalBlock FunctionalBlock
		{get; set;}

        // Property to get/set if is a System variable
        bool IsSystemVariable
		{get; set;}                 
		
		// Property to know if the network item assigned to the NV has been deleted from the AppObjects
		// True if the network item exists
		// False if the network item has been deleted
		bool OnTheNetwork
		{get; set;}                 
		

        /// <summary>
        /// LONIndex for creating items in the PLC editor
        /// </summary>
        int LONIndex
        {get; set;}

	}
}
