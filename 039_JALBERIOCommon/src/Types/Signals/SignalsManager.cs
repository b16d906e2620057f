/*
 * Builds signal types, mostly analog ones described in an XML resource embedded in the assembly. A
 * single instance, created on the first GetInstance call, parses the resource once, and every
 * query then reads that shared document. getSignalsList returns key and name pairs, and
 * GetSignal(string) gathers one entry's child elements and picks the class from its Category and
 * SubCategory. Digital signals are not read from the XML: they come from a States collection, and
 * GetDigitalSignal supplies the Off/On pair.
 */
using System;
using System.IO;
using System.Xml.Schema;
using System.Xml.XPath;
using System.Reflection;
using System.Collections;

using JALBERIO.Common.Types;
using JALBERIO.Common.Types.Signals;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.Common.Devices;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.Common.Types.Signals
{
	/// <summary>
	/// This class manage signals, It currently only handles Analog Types.
	/// </summary>

	public class SignalsManager
	{
		#region Variables
		/// <summary>
		/// Read-only parsed document that every query creates a navigator over.
		/// </summary>
		private XPathDocument xmlData = null;
		#endregion

		#region Constructors - destructor

		/// <summary>
		/// constructor
		/// </summary>		
		private SignalsManager() 
		{
			Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
			// GetManifestResourceStream returns null when no resource has this exact name, and the
			// XPathDocument constructor below then fails.
			Stream xmlStream = assembly.GetManifestResourceStream("JALBERIO.Common.Items._Types.Signals.AnalogTypes.xml");
			// Load the XML file.
			xmlData = new XPathDocument(xmlStream);
		}

		#endregion

		// Singleton 
		#region GetInstance

		private static SignalsManager _theInstance = null;


		/// <summary>
		/// This method returns an instance of SignalsManager
		/// </summary>
		/// <returns>SignalsManager</returns>
		public static SignalsManager GetInstance()
		{
			// Created on the first call and returned again on every later call.
			if (_theInstance == null)
			{
				_theInstance = new SignalsManager();
			}
			return _theInstance;
		}

		
		#endregion

		#region getSignalsList
		/// <summary>
		/// This method returns the list of available signals stored in the AnalogTypes.xml resource.
		/// </summary>
		/// <returns>Hashtable</returns>
		public Hashtable getSignalsList()
		{
			Hashtable lsSignals = new Hashtable();

			XPathNavigator navigator = xmlData.CreateNavigator();
			// Every child of AnalogTypes needs Key and Name elements, or the Value reads below hit
			// a null node; Hashtable.Add throws on a repeated Key.
			XPathNodeIterator iterator = navigator.Select("//AnalogTypes/*");

			while (iterator.MoveNext())
			{
				string key = iterator.Current.SelectSingleNode("Key").Value;
				string name = iterator.Current.SelectSingleNode("Name").Value;
				
				lsSignals.Add(key, name);
			}

			return lsSignals;
		}

		#endregion

		#region GetSignal(SignalsTypes)

		/// <summary>
		/// This method returns a signal information
		/// </summary>
		/// <returns>AnalogType</returns>
		public AnalogType GetSignal(string sID)
		{
			AnalogType type = null;
			
			XPathNavigator navigator = xmlData.CreateNavigator();

			// retrieve data
			string sTypeName = null;
			string smLdID = null;
			string sFwID = null;
			string sMin = null;
			string sMax = null;
			string sUnit = null;
			string sDir = null;
			string sCategory = null;
			string sSubCategory = null;
			string sRelSNVT = null;

			eChannelDirection dir = eChannelDirection.Unspecified;

			// If no entry has this Key, the loop does nothing, sCategory stays null, no case below
			// matches, and null is returned.
			XPathNodeIterator iterator = navigator.Select("//AnalogTypes/AnalogType[Key='" + sID + "']/*");

			while (iterator.MoveNext())
			{
				// Element names are matched case-insensitively, but Direction values are not: only
				// "In" and "Out" are recognised, anything else gives Unspecified.
				string name = iterator.Current.Name.ToUpper();

				switch (name)
				{
					case "ID":
						smLdID = iterator.Current.Value;
						break;
					case "NAME":
						sTypeName = iterator.Current.Value;
						break;
					case "FWID":
						sFwID = iterator.Current.Value;
						break;
					case "UNIT":
						sUnit = iterator.Current.Value;
						break;
					case "RELATEDSNVT":
						sRelSNVT = iterator.Current.Value;
						break;
					case "MIN":
						sMin = BaseConverter.FixDecimal(iterator.Current.Value);
						break;
					case "MAX":
						sMax = BaseConverter.FixDecimal(iterator.Current.Value);
						break;
					case "DIRECTION":
						sDir = iterator.Current.Value;

						switch (sDir)
						{
							case "In":
								dir = eChannelDirection.Input;
								break;
							case "Out":
								dir = eChannelDirection.Output;
								break;
							default:
								dir = eChannelDirection.Unspecified;
								break;
						}

						break;
					case "CATEGORY":
						sCategory = iterator.Current.Value;
						break;
				}
			}

			// Only "Output", "Active Sensor" and "Passive Sensor" build a type; other categories
			// return null. FwID must parse as a byte (0 to 255), and FwID, Min, Max and
			// RelatedSNVT must all be numeric, or a Parse call throws.
			switch (sCategory)
			{
				case "Output":
					type = new AnalogType(sID, byte.Parse(sFwID), sTypeName, dir, double.Parse(sMin), double.Parse(sMax), sUnit, int.Parse(sRelSNVT));
					break;
				case "Active Sensor":
					// With no SubCategory element the sensor is treated as "Linear"; an
					// unrecognised SubCategory leaves type null.
					XPathNavigator subCategoryNode = navigator.SelectSingleNode("//AnalogTypes/AnalogType[Key='" + sID + "']/SubCategory");
					sSubCategory = "Linear";
					if (subCategoryNode != null)
						sSubCategory = subCategoryNode.Value;

					switch (sSubCategory)
					{
						case "Linear":
							type = new ActiveSensor(sID, byte.Parse(sFwID), sTypeName, dir, double.Parse(sMin), double.Parse(sMax), sUnit, int.Parse(sRelSNVT));
							break;
						case "SQRT":
							type = new SQRTSensor(sID, byte.Parse(sFwID), sTypeName, dir, double.Parse(sMin), double.Parse(sMax), sUnit, int.Parse(sRelSNVT));
							break;
						case "Suppression":
							type = new SuppressionSensor(sID, byte.Parse(sFwID), sTypeName, dir, double.Parse(sMin), double.Parse(sMax), sUnit, int.Parse(sRelSNVT));
							break;
					}

					break;
				case "Passive Sensor":
					// The number of SensorCoef elements sets the array length, and each
					// coefficient is then looked up by Index 0 to length-1. For example, three
					// coefficients need Index values 0, 1 and 2; a gap in the numbering makes
					// SelectSingleNode return null.
					iterator = navigator.Select("//AnalogTypes/AnalogType[Key='" + sID + "']/SensorCoefs/*");
					
					int length = iterator.Count;
					double[] coefs = new double[length];

					for (int c = 0; c < length; c++)
					{
						// Retrieve coefs
						string coef = navigator.SelectSingleNode("//AnalogTypes/AnalogType[Key='" + sID + "']/SensorCoefs/SensorCoef[Index='" + c + "']/Coef").Value;
						coefs[c] = double.Parse(BaseConverter.FixDecimal(coef));
					}

					type = new PassiveSensor(sID, byte.Parse(sFwID), sTypeName, dir, double.Parse(sMin), double.Parse(sMax), sUnit, int.Parse(sRelSNVT), coefs);
					
					break;
			}

			return type;
		}

		#endregion

		#region GetSignal(States)

		/// <summary>
		/// The ID is always "Binary", whatever states are passed.
		/// </summary>
		public DigitalType GetSignal(States states)
		{
			return new DigitalType("Binary", states);
		}

		/// <summary>
		/// The plain binary signal: Off is 0 and On is 1, the values FrmDigital shows.
		/// </summary>
		public DigitalType GetDigitalSignal()
		{
			// Off is added first, so it becomes the default value of the resulting DigitalType.
			States states = new States();
			states.Add(new State("Off", 0));
			states.Add(new State("On", 1));
			return GetSignal(states);
		}

		#endregion

	}

}
