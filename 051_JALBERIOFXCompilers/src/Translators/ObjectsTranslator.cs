/*
 * Builds the objects table in two steps: it first writes supply references into the firmware data
 * of native-object inputs, then compiles each application object into its own table element.
 * Translate counts leaf elements recursively for the header. It then runs FillUpObjInputs over
 * volatile and permanent device items, their struct fields, and object outputs, including those
 * inside macros. Only after that does it compile the objects through the compiler factory. The
 * four-byte header is attached as a calculator and holds the table size, passed through
 * BaseConverter.SwapBytes, followed by the leaf count.
 */
using System;
using System.Collections.Generic;
using System.Text;

using JALBERIO.FX.Common;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Macro;
using System.Collections;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Translators
{
	/// <summary>
	/// Summary description for ObjectsTranslator.
	/// </summary>
	public class ObjectsTranslator : TableTranslator
	{
		public const short DB_OBJECTS_TABLE_HEADER_SIZE		= 4;

		private ICompilerFactory m_CompilerFactory;
		/// <summary>
		/// Number of leaf elements found by pCountObjects; it only grows on an instance, and
		/// CalculateHeader stores it as a single byte.
		/// </summary>
		private int m_objectCounter;
		
		public ObjectsTranslator( FwDatabase db)
            : base( db)
		{
			m_CompilerFactory = FactoryRepository.GetFactory<ICompilerFactory>();
		}

		#region TableTranslator Members

		public override DBTable Translate(object source)
		{
			DBTable oTable = (DBTable)DatabaseFactory.CreateTable( eDBTable.Objects, DB_OBJECTS_TABLE_HEADER_SIZE ) ;

			IDeviceApplication application = source as IDeviceApplication;
			// A source that is not an IDeviceApplication yields an empty table with no header
			// attached.
			if ( application != null )
			{
				this.pCountObjects( application as IContainerElement );

				IEnumerable<IAppObject> applicationObjects = application.AppObjects;
				ObjectsTranslator.FillUpObjInputs( applicationObjects, application.Profile );

				this.TranslateObjects( oTable, applicationObjects );

				oTable.AttachHeader( new DBTable.HeaderCalculator( CalculateHeader ) );
			}

			return oTable;
		}

		public void TranslateObjects( DBTable objectsTable, IEnumerable<IAppObject> objs )
		{
			JALBERIO.FX.Compilers.Objetcs.ObjectCompiler compiler = null;

			if ( objs != null )
			{
				DBTable.ByteArray arrayConstantBytes;

				foreach ( IAppObject oObj in objs )
				{
					// The factory is cast to the concrete CompilerFactory, and each compiler
					// receives this translator along with the object.
					compiler = ( ( CompilerFactory)m_CompilerFactory).GetCompiler( oObj, this );
					arrayConstantBytes = compiler.Compile( oObj );
					objectsTable.AddBytes( oObj.Name, arrayConstantBytes );
				}
			}
		}

		private DBTable.ByteArray CalculateHeader( DBTable table )
		{
			DBTable.ByteArray header = new DBTable.ByteArray( DB_OBJECTS_TABLE_HEADER_SIZE );
			// The size is cast to short, so only sizes up to 32767 keep their value.
			byte[] bytesSize = BitConverter.GetBytes( (short)table.Size );
			bytesSize = BaseConverter.SwapBytes( bytesSize );
			header.CopyRange( 0, bytesSize );
			header[2] = (byte)this.m_objectCounter;
			header[3] = (byte)0;
			return header;
		}

        /// <summary>
        /// Containers are descended into and are not counted themselves. Example: two objects plus
        /// a container holding three objects give 5.
        /// </summary>
        private void pCountObjects( IContainerElement oContainer )
        {
            foreach ( IApplicationElement oElement in oContainer.AppElements )
            {
                if ( oElement is IContainerElement )
                {
                    this.pCountObjects( oElement as IContainerElement );
                }
                else
                {
                    this.m_objectCounter++;
                }
            }
        }

		#endregion

		/// <summary>
		/// Device items pass their own ExportIndex as the source index with sub-index -1: volatile
		/// inputs use NVISupply and permanent items use CPSupply. Struct fields are supplied even
		/// when the parent item is not connected. For volatile items, ExportIndex is the field
		/// NVTranslator.Translate assigns by list position.
		/// </summary>
		static private void FillUpObjInputs( IEnumerable<IAppObject> objs, IProfile<IDeviceItem> profile )
		{
			// Input device items
			if ( profile != null && profile.VolatilesItems != null )
			{
				foreach ( IDeviceItem devItem in profile.VolatilesItems )
				{
					if ( devItem.Direction == eDirection.Input )
					{
						if ( devItem.IsConnected)
						{
							if ( devItem.Type != null )
							{
								SupplyInputs( devItem as ISource, eRefType.NVISupply, devItem.ExportIndex, -1, devItem.Type.TypeInfo.Factor );
							}
						}

                        ObjectsTranslator.SupplyWithFields( devItem, eRefType.NVISupply );
					}
				}
			}

			if ( profile != null && profile.PermanentItems != null )
			{
                foreach ( IDeviceItem devItem in profile.PermanentItems )
                {
                    if ( devItem.IsConnected )
                    {
                        SupplyInputs( devItem as ISource, eRefType.CPSupply, devItem.ExportIndex, -1, devItem.Type.TypeInfo.Factor );
                    }

                    ObjectsTranslator.SupplyWithFields( devItem, eRefType.CPSupply );
                }
			}

			// Now the outputs
			FillUpInputsWithOutputs( objs );
		}

		static private void FillUpInputsWithOutputs( IEnumerable<IAppObject> objs )
		{
			if ( objs != null )
			{
				foreach ( IAppObject oObj in objs )
				{
                    if (oObj.Outputs != null)
                    {
					    IOutput output;

					    foreach ( IOutput outp in oObj.Outputs )
					    {
						    if ( outp.IsConnected)
						    {
							    output = Connector.GetOutputSource( outp as ITarget );
							    if ( output != null )
							    {
								    // The output is referenced by its object's exec order and its
								    // index within that object, the same reference shape
								    // CompileSingleNV uses for NV outputs.
								    SupplyInputs( outp as ISource, eRefType.OutputSupply, output.ContainerObject.ExecOrder, (short)output.Index, output.Type.TypeInfo.Factor );
							    }
						    }
					    } // output
                    }

                    // If its a block, recursive call
                    if (oObj is IMacroObject)
                    {
                        // Macro contents are handled recursively, so outputs inside blocks also
                        // supply their inputs.
                        IMacroObject macro = (IMacroObject)oObj;
                        FillUpInputsWithOutputs(macro.AppObjects);
                    }
				} // foreach
			}
		}
		
		/// <summary>
		/// Only IInput targets are touched. A native object's input gets the reference bytes copied
		/// to the start of FWInfo.Raw and, when extended, the factor at Raw[2]. A block input is
		/// treated as a source and its own targets get the same reference, so the value reaches
		/// native inputs through any depth of nested blocks.
		/// </summary>
		static private void SupplyInputs( ISource src, eRefType refType, short srcIndex, short srcSubIndex, byte factor )
		{
			foreach ( ITarget target in src.Targets )
			{
				if ( target is IInput ) // we are supplying inputs only (outputs and datapoints to inputs, inputs to inputs)
				{
					IInput input = (IInput)target;
					if ( input.ContainerObject is INativeObject ) // Native object
					{
						byte[] byRef = ReferenceGenerator.BuildItemReference(refType, srcIndex, srcSubIndex );
						byRef.CopyTo( input.FWInfo.Raw, 0 );

                        if(input.IsExtended)           
                        {
                            input.FWInfo.Raw[2] = factor;
                        }
					}
                    else // it is a block
					{
						SupplyInputs( input as ISource, refType, srcIndex, srcSubIndex, factor );
					}
				}
			}
		}

        /// <summary>
        /// Each connected, typed field of a struct item supplies its targets with the parent's
        /// ExportIndex as the index and the field's Offset as the sub-index.
        /// </summary>
        private static void SupplyWithFields( IDeviceItem devItem, eRefType refType )
        {
            if ( devItem.Type is IStructType )
            {
                foreach ( IFieldItem field in ( (IStructItem)devItem ).Fields )
                {
                    if ( ( field as IDeviceItem ).IsConnected )
                    {
                        if ( field.Type != null )
                        {
                            SupplyInputs( field as ISource, refType, devItem.ExportIndex, field.Offset, field.Type.TypeInfo.Factor );
                        }
                    }
                }
            }
        }

	}
}
