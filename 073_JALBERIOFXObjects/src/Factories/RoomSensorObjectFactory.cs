namespace JALBERIO.FX.Objects.Factories
{
	using JALBERIO.Common.Objects;
	using JALBERIO.Common.Utilities;
	using JALBERIO.FX.Common;
	using JALBERIO.FX.Objects.Items;
	using System;
	using System.Xml;

	using JALBERIO.Common.Items;
	using JALBERIO.FX.Objects;

	/// <summary>
	/// This class represents a factory that knows how to create
	/// Native objects.
	/// </summary>
	internal class RoomSensorObjectFactory : NativeObjectFactory
	{
		#region Constants

		// Strings defining node names used in the 'Object.Xml' file
		private const string XML_ELEM_OBJ_FIXED_DDB = "FixedDDB";
		private const string XML_ELEM_OBJ_FIXED_SHDB = "FixedSHDB";

		private const string XML_NODE_REFERENCE = "Reference";

		private const string XML_NODE_N2_REGION = "N2Region";

		// Strings defining attribute names used in 'Object.Xml' files
		private const string XML_ATTR_ATTRIBUTE_NUM = "AttributeNumber";
		private const string XML_ATTR_N2_OBJ_NUM = "N2ObjNumber";
		private const string XML_ATTR_POLLING_MODE = "PollingMode";
		private const string XML_ATTR_WRITING_MODE = "WritingMode";

		#endregion

		#region Constructor. There is no default constructor.
		/// <summary>
		/// Constructor. Initializes an instance of this class with the required
		/// information.
		/// </summary>
		/// <param name="path">
		/// Specifies the location of the SW ObjectID where the object 
		/// information resides.
		/// </param>
		public RoomSensorObjectFactory(string path) : base(path)
		{
		}
		#endregion
		#region Protected (or Friend) Methods
		/// <summary>
		/// The purpose of this function is to calculate the size of the 
		/// ObjectDatabase (CDB) section of the memory that is owned by a given object.
		/// This is a virtual function and is optionally overriden by the concrete Factory 
		/// for this object.
		/// </summary>
		/// <param name="obj">
		/// Specifies a reference to a AppObject for which the CDB needs to be
		/// calculated.
		/// </param>
        protected override void CalculateCDBSize(IAppObject obj) { }
		/// <summary>
		/// Creates an Application Object as per the information specified in the 
		/// input AppObjectInfo parameter.
		///
		/// Description:
		/// 
		/// This is a virtual method. This method allocates a new instance of a
		/// AppObject and initializes it with the details parsed from the XML
		/// file. This method may be overriden by the specific factories that 
		/// may choose to create a more specific AppObject.
		/// </summary>
		/// <param name="objInfo">
		/// Specifies a reference to the AppObjectInfo class which contains the 
		/// details of the object to be built.
		/// </param>
		/// <returns>
		/// Returns a reference to the defined AppObject object.
		/// </returns>
		protected override IAppObject CreateAppObject(AppObjectInfo objInfo)
		{
            // The base call reads the name, icon, IDs and category; only those fields are copied,
            // because the dimension must come from the fixed sizes below.
            NativeObject obj = (NativeObject)base.CreateAppObject(objInfo);

		    XmlElement element = objInfo.GetXmlDocument().DocumentElement;
		    // FixedDDB and FixedSHDB must exist and hold plain integer text; a missing node throws
		    // NullReferenceException and non-numeric text throws FormatException.
		    int ddb = int.Parse(element.SelectSingleNode(XML_ELEM_OBJ_FIXED_DDB).FirstChild.Value);
		    int shdb = int.Parse(element.SelectSingleNode(XML_ELEM_OBJ_FIXED_SHDB).FirstChild.Value);
		    // Only the DDB and SHDB slots carry sizes; the other two slots are fixed at zero for
		    // this object.
		    IFwDimension dimension = new FwDimension(0, ddb, 0, shdb);
		    RoomSensorObject obj2 = new RoomSensorObject(obj.Name, obj.Description, obj.ObjIcon, obj.SwID, 
                obj.Category, dimension, obj.FwID) {};
            return obj2;
		}

		/// <summary>
		/// Creates an Application Object profile as per the information 
		/// specified in the input AppObjectInfo parameter.
		/// </summary>
		/// <param name="appObj">
		/// Specifies a reference to an AppObject object for which the profile
		/// needs to be created.
		/// </param>
		/// <param name="objInfo">
		/// Specifies a reference to the AppObjectInfo class which contains the 
		/// details of the object to be built.
		/// </param>
		protected override void CreateProfile(IAppObject appObj, AppObjectInfo objInfo)
		{
			// Variables declaration
			ObjectItemList<IInput> inputs = new ObjectItemList<IInput>();
			ObjectItemList<IOutput> outputs = new ObjectItemList<IOutput>();
			Attributes atts = new Attributes();

		    XmlElement element = objInfo.GetXmlDocument().DocumentElement;

		    // Before creating the Room Sensor specific inputs/outputs,
		    // create the default inputs/outputs
		    base.CreateProfile(appObj, objInfo);

		    // Now create the Room Sensor specific inputs/outputs
		    // and replace the default ones.
		    XmlElement inRoElem;
		    inRoElem = (XmlElement)element.SelectSingleNode("InReferences");
		    short inIndex = 0;
		    // Items come out in the order of the XML children, not the base profile order, and any
		    // base item whose name has no XML child is left out.
		    foreach(XmlNode inNode in inRoElem.ChildNodes)
		    {
			    foreach (Input input in appObj.Inputs)
			    {
			        if (inNode.Name == input.Name)
			        {
			            // A zero position marks an item that gets N2 addressing from its XML
			            // attributes; any other position keeps the base item and only renumbers
			            // it.
			            if (input.FWInfo.Position == 0)
			            {
			                string n2Object = inNode.Attributes[XML_ATTR_N2_OBJ_NUM].Value;
			                string n2Att = inNode.Attributes[XML_ATTR_ATTRIBUTE_NUM].Value;
			                // WritingMode and PollingMode must be integer text and are cast to the
			                // enums without a range check, so an unknown number becomes an
			                // undefined enum value.
			                eN2ProtocolCommand wrMode = (eN2ProtocolCommand)int.Parse(inNode.Attributes[XML_ATTR_WRITING_MODE].Value);
			                eN2PollMode polMode = (eN2PollMode)int.Parse(inNode.Attributes[XML_ATTR_POLLING_MODE].Value);

                            RoomSensorInput roomInput = new RoomSensorInput(
                                input.Name, input.IsVisible, input.CompatibleList.ToString(), input.IsMandatory,
                                input.FWInfo, input.IsTypeDependent, n2Object, n2Att, wrMode, polMode) {
                                Index = inIndex++
                            };
                            inputs.Add(roomInput);
			            }
			            else
			            {
			                input.Index = inIndex++;
			                inputs.Add(input);
			            }
			            // Only the first base input with a matching name is used; duplicate XML
			            // children each add another item.
			            break;
			        }
				}
		    }	    

		    XmlElement outRoElem;
		    outRoElem = (XmlElement)element.SelectSingleNode("OutReferences");
            short outIndex = 0;
            foreach (XmlNode outNode in outRoElem.ChildNodes)
		    {
			    // Every matched output is replaced by a RoomSensorOutput, with no position test,
			    // so all output children need N2ObjNumber, AttributeNumber and PollingMode.
			    foreach (Output output in appObj.Outputs)
			    {
                    if (outNode.Name == output.Name)
                    {
                        string n2Object = outNode.Attributes[XML_ATTR_N2_OBJ_NUM].Value;
                        string n2Att = outNode.Attributes[XML_ATTR_ATTRIBUTE_NUM].Value;
			            eN2PollMode polMode = (eN2PollMode)int.Parse(outNode.Attributes[XML_ATTR_POLLING_MODE].Value);

			            RoomSensorOutput roomOutput = new RoomSensorOutput(
                            output.Name, output.Type, output.IsVisible, n2Object, n2Att, polMode)
                        {
                            Index = outIndex++
                        };
					    outputs.Add(roomOutput);
				        break;
			        }
			    }
		    }

            XmlElement attRoElem;
            attRoElem = (XmlElement)element.SelectSingleNode(XML_ELEM_OBJ_ATTS);
		    short attIndex = 0;
            foreach (XmlNode attNode in attRoElem.ChildNodes)
		    {
			    foreach (StandardAttribute att in appObj.Attributes)
			    {
			        // Don't create the attributes we don't need anymore
			        if (attNode.Name == att.Name)
			        {
			            // As with inputs, only zero-position attributes are rebuilt with N2
			            // details; the rest are kept and renumbered.
			            if (att.FWInfo.Position == 0)
			            {
			                string n2Object = attNode.Attributes[XML_ATTR_N2_OBJ_NUM].Value;
			                string n2Att = attNode.Attributes[XML_ATTR_ATTRIBUTE_NUM].Value;
                            eN2ProtocolCommand wrMode = (eN2ProtocolCommand)int.Parse(attNode.Attributes[XML_ATTR_WRITING_MODE].Value);
			                eN2PollMode polMode = (eN2PollMode)int.Parse(attNode.Attributes[XML_ATTR_POLLING_MODE].Value);

			                RoomSensorAttribute roomAtt = new RoomSensorAttribute(
			                    att.Name, att.Type, att.IsVisible, att.FWInfo, att.Min, att.Max, 
                                n2Object, n2Att, wrMode, polMode);
                            // The default goes through ToSingle and back to a string, so a default
                            // of 3 is stored as "3" and 2.50 as "2.5".
                            roomAtt.SetDefault(att.DefaultValue.ToSingle().ToString());
			                roomAtt.Index = attIndex++;
			                atts.Add(roomAtt);
			            }
                        else
			            {
			                att.Index = attIndex++;
			                atts.Add(att);
			            }
			            break;
			        }
			    }
		    }

            ((appObj as AppObject)).AttachProfile(new ObjectProfile(inputs, outputs, atts));

		}
		#endregion
	}
}
