/*
 * Builds procedure objects for BACnet object reads and property writes through one shared factory.
 * A driver must be set with SetDriverInterface before any procedure is made. Each procedure is
 * given the driver's object-access service, obtained with an `as` cast. MakeProcedures makes one
 * procedure per requested type and keys each by its type in a Hashtable.
 */
namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	using System.Collections;
	using System.Collections.Generic;

	using JALBERIO.Utilities.DesignByContract;
	using JALBERIO.FxCommProBACnet.Driver;
	using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

	/// <summary>
	/// Provides an interface for procedure initialisation.
	/// </summary>
	public class ObjectProcedureMaker
	{
		/// <summary>
		/// Created on the first call to Instance and returned by every later call.
		/// </summary>
		private static ObjectProcedureMaker _instance;
		/// <summary>
		/// Stays null until SetDriverInterface is called; MakeProcedure checks it first.
		/// </summary>
		private JALBERIO.FxCommProBACnet.Driver.IBACnetDriver _IDriver;

		// Constructor
        // Not instantiable
		protected ObjectProcedureMaker()
		{
		}

		public static ObjectProcedureMaker Instance()
		{
			if (_instance == null)
			{
				_instance = new ObjectProcedureMaker();
			}

			return _instance;
		}

		public void SetDriverInterface(IBACnetDriver IDriver)
		{
			_IDriver = IDriver;
		}

		/// <summary>
		/// Create a procedure.
		/// A new instance is created at each invocation.
		/// </summary>
		/// <param name="type">The type of procedure to be initialized.</param>
		/// <returns>The procedure created.</returns>
		public IProcedure MakeProcedure(ProcedureType type)
		{
			// Fails the contract check if no driver has been set yet.
			Check.Ensure(_IDriver != null);

            IProcedure procedure = null;

            if (type == ProcedureType.ReadExplore)
            {
                procedure = new ReadObjectProcedure(_IDriver.GetService(ServiceTypeEnum.objectAccess) as JALBERIO.FxCommProBACnet.Driver.BACnetServices.IObjectAccessService );
            }
            else if (type == ProcedureType.ReadExploreLight)
            {
                procedure = new ReadLightObjectProcedure(_IDriver.GetService(ServiceTypeEnum.objectAccess) as JALBERIO.FxCommProBACnet.Driver.BACnetServices.IObjectAccessService);
            }
            else if (type == ProcedureType.ReadOnPoll)
            {
                procedure = new ReadOnPollObjectProcedure(_IDriver.GetService(ServiceTypeEnum.objectAccess) as JALBERIO.FxCommProBACnet.Driver.BACnetServices.IObjectAccessService);
            }
            else if (type == ProcedureType.WriteProperty)
            {
                procedure = new WritePropertyProcedure(_IDriver.GetService(ServiceTypeEnum.objectAccess) as JALBERIO.FxCommProBACnet.Driver.BACnetServices.IObjectAccessService);
            }
			
			// Only the four types above assign a procedure, so any other ProcedureType leaves it
			// null and fails this check.
			Check.Ensure(procedure != null);
			return procedure;
		}

		/// <summary>
		/// Create a Hashtable of procedures.
		/// </summary>
		public Hashtable MakeProcedures(List<ProcedureType> procTypeList)
		{
			Hashtable table = new Hashtable();
			IProcedure proc;
			foreach (ProcedureType procType in procTypeList)
			{
				proc = ObjectProcedureMaker.Instance().MakeProcedure(procType);
				// Hashtable.Add throws on a key already present, so a list naming the same type
				// twice fails on the second entry.
				table.Add(procType, proc);
			}
			return table;
		}
	}
}
