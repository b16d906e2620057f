using System;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Items;
using System.Drawing;
using JALBERIO.FX.Objects.XTXP;

namespace JALBERIO.FX.Objects
{
    /// <summary>
    /// Implement a room sensor. This object is internal in the device (xT *or* Crescendo Local I/O).In terms of the LON, it is an Enterprise type object
    /// </summary>
    [Serializable]
    public class RoomSensorObject : NativeObject, IRoomSensor
    {
        #region Constants

        private const int DIM_SNSR_CDB_SIZE = 2; //Size of CDB space used by the room sensor object
        private const int DIM_SNSR_DDB_SIZE = 2; //Size of DDB space used by the room sensor object
        /// <summary>
        /// Header size of the sensor's CDB, exposed through CDBHeaderSize().
        /// </summary>
        private const int DIM_CDB_SNSR_HEADER = 7;

        /// <summary>
        /// Only one connected device is supported, so NumOfConnectedDevice is always 1.
        /// </summary>
        private const int NUM_OF_CONNECTED_DEVICE = 1; //device = 1 room sensor for now anyway

        #endregion

        #region Constructors

        public RoomSensorObject(string name, string description, Icon icon, string swID,
                 string category, IFwDimension fwDim, short fwID)
            : base(name, description, icon, swID, category, fwDim, fwID)
        {
        }

       #endregion

		#region Properties
		public byte NumOfConnectedDevice
		{
			get 
			{
				return NUM_OF_CONNECTED_DEVICE;
			}
		}
		#endregion

		#region UpdateFwDimension
		public static int CDBHeaderSize()
		{
			return DIM_CDB_SNSR_HEADER;
		}

		// allows updating the dimensions of the RS object from the Engine.
		// it is composed of standard CDB and DDB (pre-mapped with the physical input/outputs)
		// *and* variable CDB/DDB (UI variables).
		public void UpdateFwDimension()
		{
			// The compiled hex stream holds the total CDB and DDB sizes. The fixed part is
			// subtracted so that only the variable share is stored.
			ICompilerFactory compilerFactory = FactoryRepository.GetFactory<ICompilerFactory>();
			IAppObjectCompiler oCompiler = compilerFactory.CreateAppObjectCompiler(this);

			string project = oCompiler.GetHexStream(this);

			// Hex characters 6–9 hold the total CDB size. Example: "01F4" gives 500, and with a
			// fixed CDB of 2 the variable CDB becomes 498.
			int size = int.Parse(project.Substring(6,4) , System.Globalization.NumberStyles.HexNumber);
			VariableFwDimension.CDB = size - FwDimension.CDB;

			// Hex characters 10–13 hold the total DDB size, read the same way as the CDB size.
			size = int.Parse(project.Substring(10, 4), System.Globalization.NumberStyles.HexNumber);
			VariableFwDimension.DDB = size - FwDimension.DDB;
		}



		#endregion
    }
}
