namespace JALBERIO.FX.Objects.Factories
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Xml;
	using JALBERIO.Common.Objects;
	using JALBERIO.Common.Items;
	using JALBERIO.Common.Utilities;
	using JALBERIO.Common.Types;
	using JALBERIO.FX.Common;
	using JALBERIO.FX.Objects.Items;
	using JALBERIO.FX.Objects.XTXP;
	using Attribute = JALBERIO.FX.Objects.Items.Attribute;

	/// <summary>
	/// This class represents a factory that knows how to create
	/// XTXP objects.
	/// </summary>
	internal class XTXPObjectFactory : NativeObjectFactory
	{
		#region Constants
		// Name of the object holding the XT and XP modules
		private const string SW_ID_OBJ_XT_XP = "O_XT9100_id";

		// Strings defining node names used in the 'Object.Xml' file
		private const string XML_ELEM_OBJ_XTXP_DDB = "FixedDDB";
		private const string XML_ELEM_OBJ_XTXP_SHDB = "FixedSHDB";
		private const string XML_ELEM_OBJ_XTXP_MODULES = "Modules";
		private const string XML_ELEM_OBJ_XTXP_OUTPUTS = "Outputs";
		private const string XML_ELEM_XP_AI = "AI";
		private const string XML_ELEM_XP_DI = "DI";
		private const string XML_ELEM_XP_AO = "AO";
		private const string XML_ELEM_XP_DO = "DO";
		private const string XML_ELEM_OBJ_MAX_INSTANCES = "MaxInstances";

		// Strings defining node and attributes used in the 'XP modules' xml files
		private const string XML_ELEM_XP_NUM_POINTS = "Number";
		private const string XML_ELEM_XP_POINT_ATTRIBUTES = "Attributes";
		
		// Strings defining node names used in the 'XTXP Module' xml file

		private const string XML_ELEM_XT_ATTR_N2ADDRESS = "N2_Address";
		private const string XML_ELEM_XT_ATTR_PRIORITY = "Priority";
		private const string XML_ELEM_XT_ATTR_POWERLINE_FREQ = "Powerline_Freq";
		private const string XML_ELEM_XT_ATTR_BEHAV_COMM_FAIL = "Behaviour_OnCommFailure";
		private const string XML_ELEM_XT_ATTR_MTBC = "MaxTimeBetweenComm";
		private const string XML_ELEM_XT_ATTR_DO_PULSE_TIME = "DO_PulseTime";
		private const string XML_ELEM_XP_POINT_INS = "InReferences";
		private const string XML_ELEM_XP_POINT_OUTS = "OutReferences";
		private const string XML_ELEM_XP_POINT_TYPE = "SNVTType";
		private const string XML_ELEM_XP_POINT_VALUE = "Value";
		private const string XML_ELEM_XP_POINT_ATTR_ALIAS = "Alias";
		private const string XML_ELEM_XT_ATTRIBUTES = "Attributes";

		// Const defining special output attributes
		private const string XP_ATTR_COUNTER_LENGTH = "Counter_Length";

		#endregion

		#region Constructor - There is no default constructor

		/// <summary>
		/// Constructor. Initializes an instance of this class with the required
		/// information.
		/// </summary>
		/// <param name="path">
		/// Specifies the location of the SW ObjectID where the object 
		/// information resides.
		/// </param>
		public XTXPObjectFactory(string path) : base(path)
		{

		}
		#endregion
		#region Private (or Friend) methods
		/// <summary>
		/// Creates an application object as per the information specified in the 
		/// input AppObjectInfo parameter.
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
            // The base object supplies the common fields; the dimension is rebuilt from the fixed
            // sizes, as for the room sensor.
            NativeObject obj = (NativeObject)base.CreateAppObject(objInfo);
		    XTXPObject xo;
		    IFwDimension dim;

		    XmlElement appElem = objInfo.GetXmlDocument().DocumentElement;
			
		    int ddb = int.Parse(appElem.SelectSingleNode(XML_ELEM_OBJ_XTXP_DDB).FirstChild.Value);
		    int shdb = int.Parse(appElem.SelectSingleNode(XML_ELEM_OBJ_XTXP_SHDB).FirstChild.Value);
			
            dim = new FwDimension(0, ddb, 0, shdb);
            // objInfo.SwId is used here, not obj.SwID; msPath is passed in so the object can find
            // its module files.
            xo = new XTXPObject(this.msPath, obj.Name, obj.Description, obj.ObjIcon, objInfo.SwId, obj.Category,
                dim, obj.FwID);

            return xo;
		}

		/// <summary>
		/// Creates an application object profile as per the information specified in the 
		/// input AppObjectInfo parameter.
		/// </summary>
		/// <param name="appObj">AppObject object for which the profile needs to be created.</param>
		/// <param name="objInfo">
		/// Specifies a reference to the AppObjectInfo class which contains the 
		/// details of the object to be built.
		/// </param>
		protected override void CreateProfile(IAppObject appObj, AppObjectInfo objInfo)
		{
            // Variables declaration
		    ObjectItemList<IInput> inputs;
		    ObjectItemList<IOutput> outputs;
		    Attributes atts = null;
		    bool hasCounters = false;

            XTXPObject xtxpObj = (XTXPObject)appObj;

            inputs = new ObjectItemList<IInput>();
            outputs = new ObjectItemList<IOutput>();


            // Inputs come from module output points and outputs from module input points, seen
            // from the controller side.
            pBuildInps(xtxpObj, inputs);
            pBuildOuts(xtxpObj, outputs);
            // Special outputs are added after the point outputs, so their list positions follow
            // the module points even though their offsets start at the outputs offset.
            pBuildSpecialOuts(xtxpObj, outputs);
			

            if ( xtxpObj.NumberOfCounters > 0 )
            {
                hasCounters = true;
            }


            // There is no IsEditable property in Preconfigured objects so get the attributes from the 
            // data base.
            XmlElement element = objInfo.GetXmlDocument().DocumentElement;

			//Build the Attributes collection
			XmlElement xmlElem2;
            // Attributes stay null when the element is missing or empty, and the profile is then
            // built with a null attribute collection.
            xmlElem2 = (XmlElement)element.SelectSingleNode(XML_ELEM_XT_ATTRIBUTES);
			if ( xmlElem2 != null && xmlElem2.ChildNodes.Count > 0)
			{
				atts = new Attributes();
                pBuildAtts(xtxpObj, atts, xmlElem2, hasCounters, this.msPath);
			}


			ObjectProfile profile = new ObjectProfile(inputs, outputs, atts);


            ((appObj as AppObject)).AttachProfile(profile);
		}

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

        private void pBuildInps(XTXPObject xtxpObj, ObjectItemList<IInput> inputs)
        {
            // Input offsets start right after the CDB area and each one moves on by the size of
            // the previous input.
            int byteNum = xtxpObj.CDBLength;

            foreach (XPModule module in xtxpObj.ExpModules)
            {
                foreach (XPOutputPoint pt in module.XPOutputPoints)
                {
                    if ( inputs.Count > 0 )
                    {
                        // Example: with CDBLength 20 and earlier sizes 2 and 4, the third input is
                        // placed at byte 26.
                        byteNum += ((Input)inputs[inputs.Count - 1]).FWInfo.Size;
                    }
                    // Input indexes start at 1, so the first input gets index 1 while the list is
                    // empty.
                    pt.CreateInput(null, (short)(inputs.Count+1), byteNum);
                    pt.Input.Index = (short)inputs.Count+1;
                    inputs.Add(pt.Input);
                }
            }
        }



        private static void pBuildOuts(XTXPObject xtxpObj, ObjectItemList<IOutput> outputs)
        {
            // Point outputs start after the alarm output, if any, and a space of 4 bytes per counter;
            // with 2 counters, no alarm and an outputs offset of 40, the first point output is at 48.
            int byteNum = xtxpObj.GetObjectOutputsOffset() + pGetAlarmLength(xtxpObj) + xtxpObj.NumberOfCounters * 4;

            foreach (XPModule module in xtxpObj.ExpModules)
            {
                foreach (XPInputPoint pt in module.XPInputPoints)
                {
                    if ( outputs.Count > 0 )
                    {
                        byteNum += ((Output)outputs[outputs.Count - 1]).FWInfo.Size;
                    }
                    // Output indexes start at 0, unlike inputs, which start at 1.
                    pt.CreateOutput(null, (short)outputs.Count, byteNum);
                    pt.Output.Index = (short)outputs.Count;
                    outputs.Add(pt.Output);
                }
            }
        }


		#region Build Special Outputs
        private static void pBuildSpecialOuts(XTXPObject xtxpObj, ObjectItemList<IOutput> outputs)
        {
            // Variables declaration
            TypeBuilder typeBuilder = TypeBuilder.GetInstance();
            
            int alarmLen = pGetAlarmLength(xtxpObj);

            // Alarm point count added for XF-XP102-230 series modules
            if (alarmLen > 0)
            {
				string name = "AI AlarmStatus";
				string type = "83";

                FWInfo fwInfo = new FWInfo(eFwDBType.Output, (byte)alarmLen, 0);
				// The alarm output sits at the outputs offset, ahead of the counters.
				fwInfo.SetOffset(xtxpObj.GetObjectOutputsOffset());

                Output alarmOutput = new Output(name, typeBuilder.Build(type), true, fwInfo, false, false, true);
                alarmOutput.Index = 0;
                outputs.Add(alarmOutput);
			}

            // Binary Counters
            if ( xtxpObj.NumberOfCounters > 0 )
            {
                for ( int i=0; i<=(xtxpObj.NumberOfCounters-1); i++ )
                {
                    string name = "Binary ("+i+") Counter";
                    string type = "51";
                    
                    IType idType;
                    // Each counter is 4 bytes long at outputs offset plus the alarm length plus 4*i;
                    // with no alarm, counter 2 at offset 40 lands at 48.
                    FWInfo fwInfo = new FWInfo(eFwDBType.Output, (byte)4, (short)i);
                    fwInfo.SetOffset((short)(xtxpObj.GetObjectOutputsOffset()+alarmLen+i*4));
                    
                    idType = typeBuilder.Build(type);
			        Output output = new Output(name, idType, true, fwInfo, false, false, true);
			        // Counter indexes run from 0, the same range as the point outputs' indexes.
			        output.Index = (short)i;
                    output.IsUIWritable = true;
			        outputs.Add(output);
                    
                }
            }
        }

		#endregion


        private static void pBuildAtts(XTXPObject xtxpObj, Attributes Atts, 
                                       XmlElement AttsEl, bool hasCounters,
                                       string strObjectsPath)
		{
            string name;
            string defValue = null;
            string typeStr;
            IType type;
            Attribute att;
            FWInfo fwInfo;
			string filename;
			XmlDocument xmldoc;
			XmlElement rootelement;
			TypeBuilder typeBuilder = TypeBuilder.GetInstance();

			// An empty collection means a first build, so attributes are created from the XML. A
			// filled collection means an update, where each child's text is copied onto the
			// attribute with the same name.
			if (Atts.Count == 0)
			{
				foreach ( XmlNode node in AttsEl.ChildNodes )
				{
					// type is reset for each node; a node without SNVTType leaves it null and the
					// Length read below then throws.
					type = null;
					name = node.Name;
					foreach (XmlNode subnode in node.ChildNodes)
					{
						switch (subnode.Name)
						{
							case XML_ELEM_XP_POINT_TYPE:
								typeStr = subnode.FirstChild.Value;
								type = typeBuilder.Build(typeStr);
								break;
							case XML_ELEM_ATT_DEFAULT_VALUE:
								// defValue is not reset between nodes, so a node without a default
								// value reuses the previous node's value.
								defValue = subnode.FirstChild.Value;
								break;
						}
					}
                    fwInfo = new FWInfo(eFwDBType.Attribute, (byte)type.Length, 0);

                    att = new StandardAttribute(name, type, true, fwInfo);
                    (att).SetDefault(defValue);
                    Atts.Add(att);
				}
			}
			else
			{
                foreach (XmlNode node in AttsEl.ChildNodes)
                {
                    // Each child must have text and a matching attribute name; otherwise the value
                    // read or the cast result is null and throws.
                    defValue = node.FirstChild.Value;
                    ((Atts.GetItemByName(node.Name) as Attribute)).SetValue(defValue);
                }
			}

		    if (hasCounters && Atts.GetItemByName(XP_ATTR_COUNTER_LENGTH) == null)
		    {
                // The counter length type is read from the first module's own XML file, under the
                // XT/XP object folder.
                filename = strObjectsPath + "\\" + SW_ID_OBJ_XT_XP + "\\" +
                    xtxpObj.FirstModuleID + "\\" + xtxpObj.FirstModuleID + ".xml";

                xmldoc = new XmlDocument();
                xmldoc.Load(filename);

                rootelement = xmldoc.DocumentElement;

                // The type name is the text of the first child of that file's Attributes element.
                type = typeBuilder.Build(rootelement.SelectSingleNode("Attributes").FirstChild.FirstChild.Value);

                att = new StandardAttribute(XP_ATTR_COUNTER_LENGTH, type);
                att.SetDefault();
                Atts.Add(att);
            }
		}

        // The alarm output of an XP102 module: more than 8 input points need a 4-byte alarm
        // field, 8 or fewer need 2; for example 12 points give 4. Other modules have none (0).
        private static int pGetAlarmLength(XTXPObject xtxpObj)
        {
            if (xtxpObj.ExpModules.Count > 0 && xtxpObj.ExpModules[0].Name == "XP102")
            {
                return xtxpObj.ExpModules[0].XPInputPoints.Count > 8 ? 4 : 2;
            }
            return 0;
        }

        private static byte pGetNumPoints(XmlElement oXmlElem, string pointType)
		{
			XmlNode node = oXmlElem.SelectSingleNode(pointType);
			if (node != null )
			{
				// The count must fit in a byte (0 to 255); an absent point type counts as 0.
				return byte.Parse(node.SelectSingleNode(XML_ELEM_XP_NUM_POINTS).FirstChild.Value);
			}
			else
			{
				return 0;
			}
		}

		private static ObjectProfile pBuildObjectProfile(XTXPObject oXtXpObj, XmlNode oXmlNode, string strObjectsPath)
		{
			// Variables declaration
            ObjectProfile profile;
            ObjectItemList<IInput> inputs;
            ObjectItemList<IOutput> outputs;

			XmlElement xmlElem;
			Attributes atts = null;
			bool hasCounters = false;


			//Build Attributes collection
            xmlElem = (XmlElement)oXmlNode.SelectSingleNode(XML_ELEM_XT_ATTRIBUTES);
			if (xmlElem != null && xmlElem.ChildNodes.Count > 0)
			{
				// On update the existing attributes are overwritten in place instead of being
				// recreated.
				atts = oXtXpObj.Profile.Attributes;
				if (oXtXpObj.NumberOfCounters > 0) hasCounters = true;
                pBuildAtts(oXtXpObj, atts, xmlElem, hasCounters, strObjectsPath);
			}

            inputs = new ObjectItemList<IInput>();
            outputs = new ObjectItemList<IOutput>();
            XmlElement oModulesEl, oOutputsEl;
            oModulesEl = (XmlElement)oXmlNode.SelectSingleNode(XML_ELEM_OBJ_XTXP_MODULES);
            oOutputsEl = (XmlElement)oXmlNode.SelectSingleNode(XML_ELEM_OBJ_XTXP_OUTPUTS);
            pUpdateInps(oXtXpObj, inputs, oModulesEl);
            // The special outputs are added after pUpdateOuts, as in the create path, so the
            // point outputs keep the same offsets and indexes.
            pUpdateOuts(oXtXpObj, outputs, oModulesEl, oOutputsEl);
            pBuildSpecialOuts(oXtXpObj, outputs);

			// Create the profile
			profile = new ObjectProfile(inputs, outputs, atts);
			return profile;
		}

        private static void pUpdateInps(XTXPObject oXtXpObj, ObjectItemList<IInput> Inps, 
            							XmlElement oAppElem)
		{
			string pointAlias = null;
			string strValue;
			XPOutputPoint outPt;
			int k=0, i, j;
			int byteNum = oXtXpObj.CDBLength;

            // k counts XML module children and must stay in step with ExpModules; more children
            // than modules throws an index error.
            foreach (XmlNode node in oAppElem.ChildNodes)
			{
				i = 0;
				foreach (XmlNode subnode in node.ChildNodes)
				{
					// Only AO and DO groups become inputs; i is the point index inside the module.
					if (subnode.Name == XML_ELEM_XP_AO | subnode.Name == XML_ELEM_XP_DO)
					{
                        outPt = (XPOutputPoint)oXtXpObj.ExpModules[k].XPOutputPoints[i];
						j = 0;
						foreach ( XmlNode nodePt in subnode.ChildNodes)
						{
							// The alias is reset to the point name for each child, so the Alias
							// element takes effect only when it is the last child of the group.
							pointAlias = outPt.Name;
							if (nodePt.Name == XML_ELEM_XP_POINT_ATTR_ALIAS)
							{
								pointAlias = nodePt.FirstChild.Value;
							}
							else
							{
								strValue = nodePt.FirstChild.Value;
                                ((oXtXpObj.ExpModules[k].XPOutputPoints[i].PointAttributes[j]
                                    as StandardAttribute)).SetValue(strValue);
								// j counts only value children, so attribute values must appear in
								// the same order as PointAttributes.
								j++;
							}
						}
                        if (Inps.Count > 0)
                        {
                            byteNum += ((Input)Inps[Inps.Count - 1]).FWInfo.Size;
                        }

						outPt.CreateInput(pointAlias, (short)(Inps.Count+1), byteNum);
						outPt.Input.UserName = pointAlias;
                        outPt.SetName(pointAlias);
                        outPt.Input.Index = (short)Inps.Count+1;
						Inps.Add(outPt.Input);
						i++;
					}
				}
				k++;
			}

		}

		private static void pUpdateOuts(XTXPObject oXtXpObj, ObjectItemList<IOutput> Outs, 
                                        XmlElement oAppElem, XmlElement oOutputsEl)
		{
			string pointAlias = null;
			string strValue;
			XPInputPoint inPt;
			int k=0, i, j;
            int byteNum = (int)(oXtXpObj.GetObjectOutputsOffset() + pGetAlarmLength(oXtXpObj) + oXtXpObj.NumberOfCounters * 4);
			XmlElement nodeOut;

            foreach (XmlNode node in oAppElem.ChildNodes)
			{
				i = 0;
				foreach (XmlNode subnode in node.ChildNodes)
				{
					if (subnode.Name == XML_ELEM_XP_AI | subnode.Name == XML_ELEM_XP_DI)
					{
                        // AI and DI groups map to input points, which give the controller its
                        // outputs.
                        inPt = (XPInputPoint)oXtXpObj.ExpModules[k].XPInputPoints[i];
						j = 0;
						foreach ( XmlNode nodePt in subnode.ChildNodes)
						{
							pointAlias = inPt.Name;
							if (nodePt.Name == XML_ELEM_XP_POINT_ATTR_ALIAS)
							{
								pointAlias = nodePt.FirstChild.Value;
                                char[] charValue = pointAlias.ToCharArray();
                                // Aliases starting with 'A' that have '0' at the ninth character
                                // are lowercased.
                                if(charValue.Length > 8 && charValue[8]=='0' && charValue[0]=='A')
                                    pointAlias=pointAlias.ToLower();
							}
							else
							{
								strValue = nodePt.FirstChild.Value;
                                ((inPt.PointAttributes[j]
                                    as StandardAttribute)).SetValue(strValue);
								j++;
							}
						}
                        if (pointAlias == null)
                        {
                            pointAlias = inPt.Name;
                        }
                        // The alias-based offsets follow the same sizes as pBuildOuts, so both
                        // layouts match for the same modules.
                        if (Outs.Count > 0)
                        {
                            byteNum += ((Output)Outs[Outs.Count - 1]).FWInfo.Size;
                        }

						inPt.CreateOutput(pointAlias, (short)Outs.Count, byteNum);
						inPt.Output.UserName = pointAlias;
                        inPt.SetName(pointAlias);
                        inPt.Output.Index = (short)Outs.Count;
						Outs.Add(inPt.Output);
						i++;
					}
				}
				k++;
			}

			if ( oOutputsEl != null )
			{
                foreach (Output output in Outs)
                {
                    // The lookup element is named "Output" plus the index in two-digit hex, for
                    // example index 10 gives "Output0A".
                    pointAlias = output.Index.ToString("X2");
					nodeOut = (XmlElement)oOutputsEl.SelectSingleNode("Output"+pointAlias);
					if (nodeOut != null)
					{
                        output.IsUIVisible = nodeOut.GetAttribute(XML_ATT_OUT_DISPLAYABLE) == "1";
					}
				}
			}
		}

        public static void UpdateFromXmlNode(IXtXpObject oAppObject, XmlNode oXmlNode, string strObjectsPath)
		{
            List<IXPModule> modules = new List<IXPModule>();
			string moduleId, path, fullPath;

			// Variables declaration - XTXP Module
			string[] arrayRecords;
			byte numRows, numCols;

			// XmlDocument management
			XmlDocument xmldoc = new XmlDocument();
            ObjectProfile profile;


			// Attribute Defaults
			byte defNumAIs;
			byte defNumDIs;
			byte defNumAOs;
			byte defNumDOs;

            XTXPConfigurationTable table = new XTXPConfigurationTable();
			int firstPointID = 0;
            XTXPObject xtxpObj = oAppObject as XTXPObject;

			// Build the Modules collection.  
			// the module object will encapsulate everything associated with an XP module
			XmlNode node;
            node = oXmlNode.SelectSingleNode(XML_ELEM_OBJ_XTXP_MODULES);
			if (node != null)
			{
                int i = 0;
                foreach (XmlNode subnode in node.ChildNodes)
				{
                    i++;
                    // The first module's ID is kept because pBuildAtts loads the counter length
                    // type from that module's file.
                    if (i == 1) xtxpObj.FirstModuleID = subnode.Name;

					moduleId = subnode.Name;
					// Module files sit at objects path\SwID\moduleId\moduleId.xml; a missing file
					// throws from Load.
					path = System.IO.Path.Combine(strObjectsPath, xtxpObj.SwID) + "\\";
                    fullPath = System.IO.Path.Combine(path, (moduleId + "\\" + moduleId + ".xml"));
					xmldoc.Load(fullPath);

                    XmlElement pxXmlElem;
					pxXmlElem = xmldoc.DocumentElement;

                    defNumAIs = pGetNumPoints(pxXmlElem, XML_ELEM_XP_AI);
					defNumDIs = pGetNumPoints(pxXmlElem, XML_ELEM_XP_DI);
					defNumAOs = pGetNumPoints(pxXmlElem, XML_ELEM_XP_AO);
					defNumDOs = pGetNumPoints(pxXmlElem, XML_ELEM_XP_DO);


                    XPModule module = new XPModule(moduleId, path, defNumAIs, defNumAOs, 
                        defNumDIs, defNumDOs, firstPointID);
                    modules.Add(module);
                    // Point IDs run on across modules; a module with 4 AIs and 2 DOs starting at 0
                    // leaves the next one starting at 6.
                    firstPointID += module.NumAIs + module.NumAOs + module.NumDIs + module.NumDOs;
					
				}

				if (modules.Count > 0) 
				{
					int n;
                    arrayRecords = new string[modules.Count];
                    for (n = 0; n < modules.Count; n++) arrayRecords[n] = modules[n].Name;

                    // The table maps the ordered list of module names to a grid size for
                    // CreateModules.
                    numRows = table.GetRow(arrayRecords);
                    numCols = table.GetCol(arrayRecords);
                    xtxpObj.CreateModules(numRows, numCols, modules);
				}
			}

            // The profile is built after CreateModules, because the point updates index into
            // ExpModules.
            profile = pBuildObjectProfile(xtxpObj, oXmlNode, strObjectsPath);


            xtxpObj.AttachProfile(profile);

            // Item keys are set last, once the attached profile holds every item.
            ObjectFactory.SetObjectItemKeys(xtxpObj);
		}
		#endregion
	}
}
