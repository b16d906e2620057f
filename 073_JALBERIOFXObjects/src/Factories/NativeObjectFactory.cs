  /*
   * Reads an object's XML description into a NativeObject, and into a profile of inputs, outputs
   * and attributes. CreateAppObject parses the header elements and an optional icon file.
   * CreateProfile picks out the attribute, input, output and internal-value sections of a given
   * object and passes each to a builder that walks its child elements in document order.
   * Attributes are built in two passes, unit and type attributes first, so unit-dependent
   * attributes can take their size from the unit attribute's current state. Device-dependent
   * attributes get a type only if LoadTypes has supplied VariableTypes beforehand.
   */
  using JALBERIO.Common.Items;
  using JALBERIO.Common.Objects;
  using JALBERIO.Common.Types;
  using JALBERIO.Common.Utilities;
  using JALBERIO.FX.Common;
  using JALBERIO.FX.Objects.Items;
  using JALBERIO.Utilities.Collections.Generics;
  using JALBERIO.Utilities.Converters;
  using JALBERIO.Utilities.Generics;
  using System;
  using System.Collections.Generic;
  using System.Drawing;
  using System.IO;
  using System.Xml;

  namespace JALBERIO.FX.Objects.Factories;

  internal class NativeObjectFactory : ObjectFactory
  {
      /// <summary>
      /// Holds a units or types attribute from the first attribute pass, with its position among
      /// the element children, so it can be inserted back at that position once the other
      /// attributes are in the list.
      /// </summary>
      public struct TempAtt
      {
          public IAttribute moAtt;

          public int miIndex;

          public TempAtt(IAttribute att, int index)
          {
              moAtt = att;
              miIndex = index;
          }
      }

      /// <summary>
      /// Device-dependent attributes look up their type here by the name given in their XML
      /// attribute; while this is null they are built without a type.
      /// </summary>
      protected VariableTypes moVarTypes;

      public NativeObjectFactory(string path)
          : base(path)
      {
      }

      internal void LoadTypes(VariableTypes varTypes)
      {
          moVarTypes = varTypes;
      }

      /// <summary>
      /// Collects header values from the root's direct children and ignores comments. Unmatched
      /// values keep their defaults (null strings, zero numbers), and a repeated element overwrites
      /// the earlier value.
      /// </summary>
      protected override IAppObject CreateAppObject(AppObjectInfo objInfo)
      {
          string objName = null;
          string objDesc = null;
          short fwID = 0;
          string category = null;
          short ramUsage = 0;
          short bckUsage = 0;
          short staUsage = 0;
          NativeObject obj;
          IFwDimension objDim;
          XmlElement rootEl = objInfo.GetXmlDocument().DocumentElement;
          foreach (XmlNode xNode in rootEl.ChildNodes)
          {
              if (xNode.NodeType != XmlNodeType.Comment)
              {
                  // A matched element that is present but empty has no first child, so reading its
                  // value throws; numeric ones go through short.Parse, which throws on text such
                  // as "abc" or on values past 32767.
                  switch (xNode.Name)
                  {
                      case XML_ELEM_OBJ_NAME:
                          objName = xNode.FirstChild.Value;
                          break;
                      case XML_ELEM_OBJ_DESC:
                          objDesc = xNode.FirstChild.Value;
                          break;
                      case XML_ELEM_OBJ_FWID:
                          fwID = short.Parse(xNode.FirstChild.Value);
                          break;
                      case XML_ELEM_OBJ_CATEGORY:
                          category = xNode.FirstChild.Value;
                          break;
                      case XML_ELEM_OBJ_RAM_USAGE:
                          ramUsage = short.Parse(xNode.FirstChild.Value);
                          break;
                      case XML_ELEM_OBJ_BCK_USAGE:
                          bckUsage = short.Parse(xNode.FirstChild.Value);
                          break;
                  }
              }
          }

          Icon objIcon = null;
          // The icon is optional: a missing file leaves it null rather than failing.
          if (File.Exists(objInfo.ObjectIconFile))
          {
              objIcon = new Icon(objInfo.ObjectIconFile);
          }

          objDim = new FwDimension(staUsage, ramUsage, bckUsage);
          obj = new NativeObject(objName, objDesc, objIcon, objInfo.SwId, category, objDim, fwID);

          return obj;
      }

      /// <summary>
      /// Each section builds its list only when its element exists and has children; otherwise the
      /// list stays null and reaches the profile as null.
      /// </summary>
      protected override void CreateProfile(JALBERIO.Common.Objects.IAppObject appObj, AppObjectInfo objInfo)
      {
          Attributes atts = null;
          XmlElement attsEl;

          ObjectItemList<IInput> inps = null;
          XmlElement inpsEl;


          ObjectItemList<IOutput> outs = null;
          XmlElement outsEl;

          ObjectProfile prof;

          //Attribute
          XmlElement objEl = objInfo.GetXmlDocument().DocumentElement;
          attsEl = (XmlElement)objEl.SelectSingleNode(XML_ELEM_OBJ_ATTS);
          if (attsEl != null && attsEl.ChildNodes.Count > 0)
          {
              atts = new Attributes();
              pBuildAtts(atts, attsEl, appObj);
          }

          // Inputs
          inpsEl = (XmlElement)objEl.SelectSingleNode("InReferences");
          if (inpsEl != null && inpsEl.ChildNodes.Count > 0)
          {
              inps = new ObjectItemList<IInput>();
              pBuildInps(inps, inpsEl);
          }

          // Outputs
          outsEl = (XmlElement)objEl.SelectSingleNode("OutReferences");
          if (outsEl != null && outsEl.ChildNodes.Count > 0)
          {
              outs = new ObjectItemList<IOutput>();
              // Reference outputs are built with bInternal false; internal values below are
              // appended to the same list with true.
              pBuildOuts(outs, outsEl, false);
          }

          // The internal-values element wins; the internal-variables element is read only when the
          // first is absent, so the two are never combined.
          outsEl = (XmlElement)objEl.SelectSingleNode(XML_ELEM_OBJ_INTVALUES);
          if (outsEl == null)
              outsEl = (XmlElement)objEl.SelectSingleNode(XML_ELEM_OBJ_INTVARIABLES);

          if (outsEl != null && outsEl.ChildNodes.Count > 0)
          {
              // Internal outputs still need a list when no reference outputs were found.
              if (outs == null)
              {
                  outs = new ObjectItemList<IOutput>();
              }
              // pBuildOuts numbers Index from zero on each call, so internal outputs are indexed
              // from 0 again after the reference outputs.
              pBuildOuts(outs, outsEl, true);
          }

          // have to set TypeIDs on outputs based
          // on xml attribute information
          if (atts != null)
              ObjectFactoryHelper.SetTypes(atts.RetrieveType(), outs);
          ObjectFactoryHelper.SetOffset(inps, atts);
          ObjectFactoryHelper.SetOffset(outs);

          // The profile takes the lists as they stand, any of which may be null. The following
          // as-cast yields null unless appObj is an AppObject, and the call then throws.
          prof = new ObjectProfile(inps, outs, atts);
          (appObj as AppObject).AttachProfile(prof);
      }

      /// <summary>
      /// Turns each element child into an Input named by the element's tag, in document order;
      /// Index counts 0, 1, 2 across elements only.
      /// </summary>
      private void pBuildInps(ObjectItemList<IInput> oInps, XmlElement oInpsEl)
      {
          string inpName;
          bool bMandatory = false;
          bool bVisible = false;
          string SNVTs = null;
          bool bTypeDependent = false;
          FWInfo fwInfo;
          Input currInp;
          byte length = 0;
          short cdbPos = 0;
          int indx = 0;
          bool oisdep;

          foreach (XmlNode oInpNode in oInpsEl.ChildNodes)
          {
              if (oInpNode.NodeType == XmlNodeType.Element)
              {
                  inpName = oInpNode.Name;
                  // The two XML-attribute flags are reset for each input, but mandatory, visible
                  // and the SNVT list are not, so an input that omits one of those keeps the
                  // previous input's value.
                  bTypeDependent = false;
                  oisdep = false;

                  foreach (XmlAttribute att in oInpNode.Attributes)
                  {
                      switch (att.Name)
                      {
                          // This XML attribute feeds bTypeDependent, which chooses the CDB length
                          // below; the separate TypeDependent attribute goes to oisdep and on to
                          // the Input.
                          case XML_ATT_INP_IS_EXTENDED:
                              bTypeDependent = att.Value.StringToBool();
                              break;
                          case "TypeDependent":
                              oisdep = att.Value.StringToBool();
                              break;
                      }
                  }

                  foreach (XmlNode currentNode in oInpNode.ChildNodes)
                  {
                      if (currentNode.NodeType == XmlNodeType.Element)
                      {
                          switch (currentNode.Name)
                          {
                              case XML_ELEM_ITEM_CDB_POS:
                                  cdbPos = short.Parse(currentNode.FirstChild.Value);
                                  break;
                              case XML_ELEM_INP_MANDATORY:
                                  bMandatory = currentNode.FirstChild.Value.StringToBool();
                                  break;
                              case XML_ELEM_INP_SNVT_LIST:
                                  SNVTs = currentNode.FirstChild.Value;
                                  break;
                              case XML_ELEM_ITEM_VISIBLE:
                                  bVisible = currentNode.FirstChild.Value.StringToBool();
                                  break;
                          }
                      }
                  }

                  // Example: an input carrying the extended attribute with a true value gets a
                  // 3-byte CDB field, any other input a 2-byte field, at the parsed CDB position.
                  if (bTypeDependent)
                      length = 3;
                  else
                      length = 2;

                  fwInfo = new FWInfo(eFwDBType.CDB, length, cdbPos);
                  currInp = new Input(inpName, bVisible, SNVTs, bMandatory, fwInfo, oisdep);
                  currInp.Index = (short)indx++;
                  oInps.Add(currInp);
                  // Only the CDB position is reset, so the next input with no position element of
                  // its own lands at 0.
                  cdbPos = 0;
              }
          }


      }

      /// <summary>
      /// Turns each element child into an Output in document order. bInternal marks every output of
      /// this call, and Index counts only the outputs actually added.
      /// </summary>
      private void pBuildOuts(ObjectItemList<IOutput> oOuts, XmlElement oOutsEl, bool bInternal)
      {
          string outName;
          bool bDisplayWritable = false;
          bool bVisible = false;
          string snvtType = null;
          short dbPos = 0;
          short OffsetFromSharingOut = -1;
          FWInfo fwInfo;
          Output currOut;
          eFwDBType dbType = eFwDBType.CDB;
          int indx = 0;
          short length = 0;
          bool bStatic = false;

          IType snvt;
          TypeBuilder tpbldr = TypeBuilder.GetInstance();

          foreach (XmlNode oOutNode in oOutsEl.ChildNodes)
          {
              if (oOutNode.NodeType == XmlNodeType.Element)
              {
                  // Display-writable, TypeDependent and the sharing offset (back to -1) are reset
                  // for each output. SNVT type, visibility, database type and position are not, so
                  // an output that omits them inherits the previous output's values.
                  bDisplayWritable = false;
                  bStatic = false;

                  outName = oOutNode.Name;
                  OffsetFromSharingOut = -1;
                  foreach (XmlAttribute att in oOutNode.Attributes)
                  {
                      switch (att.Name)
                      {
                          case XML_ATT_OUT_DISP_WRITABLE:
                              bDisplayWritable = att.Value.StringToBool();
                              break;
                          case XML_ATT_OUT_POWER_SAVED:
                              att.Value.StringToBool();
                              break;
                          // The TypeDependent XML attribute is stored in bStatic and passed on to
                          // the Output.
                          case "TypeDependent":
                              bStatic = att.Value.StringToBool();
                              break;
                      }
                  }

                  foreach (XmlNode currentNode in oOutNode.ChildNodes)
                  {
                      if (currentNode.NodeType == XmlNodeType.Element)
                      {
                          switch (currentNode.Name)
                          {
                              case XML_ELEM_ITEM_SNVT_ID:
                                  snvtType = currentNode.FirstChild.Value;
                                  break;
                              // Each position element also picks the database: DDB, SDB or ADB. If
                              // several appear, the last one read decides both position and
                              // database. With none, the database stays CDB, or whatever the
                              // previous output chose.
                              case XML_ELEM_OUT_DDB_POS:
                                  dbPos = short.Parse(currentNode.FirstChild.Value);
                                  dbType = eFwDBType.DDB;
                                  break;
                              case XML_ELEM_OUT_SHARING_OFFSET:
                                  OffsetFromSharingOut = short.Parse(currentNode.FirstChild.Value);
                                  break;
                              case XML_ELEM_OUT_SDB_POS:
                                  dbPos = short.Parse(currentNode.FirstChild.Value);
                                  dbType = eFwDBType.SDB;
                                  break;
                              case XML_ELEM_OUT_ADB_POS:
                                  dbPos = short.Parse(currentNode.FirstChild.Value);
                                  dbType = eFwDBType.ADB;
                                  break;
                              case XML_ELEM_ITEM_VISIBLE:
                                  bVisible = currentNode.FirstChild.Value.StringToBool();
                                  break;
                          }
                      }
                  }

                  // Outputs named PLC_PARTIAL_RESULT_NAME are skipped entirely and use up no
                  // Index.
                  if (outName != PLC_PARTIAL_RESULT_NAME)
                  {
                      // The SNVT type's size becomes the field length, cut to a byte by the
                      // unchecked cast, so a size of 300 would be stored as 44.
                      length = tpbldr.GetSize(snvtType);

                      fwInfo = new FWInfo(dbType, (byte)length, dbPos, OffsetFromSharingOut);
                      snvt = tpbldr.Build(snvtType);
                      currOut = new Output(outName, snvt, bVisible, fwInfo, bInternal, bDisplayWritable, bStatic);
                      currOut.Key = "";
                      currOut.Offset = 0;
                      currOut.Index = (short)indx++;
                      oOuts.Add(currOut);
                  }
              }
          }
      }
      private void pSetCompList(BehaviorAttribute behavAtt, ObjectItemList<IInput> inps,
          Attributes atts)
      {
          if (inps != null)
          {
              foreach (Input inp in inps)
              {
                  if (inp.IsTypeDependent && behavAtt != null)
                      inp.UpdateCompatibilityList(behavAtt.Value.ToSingle().ToString());
              }

              ObjectFactoryHelper.SetOffset(inps, atts);
          }
      }
      /// <summary>
      /// Builds attributes in two passes over the element children. First the units and types
      /// elements become BehaviorAttribute objects, held aside. Then every other element is built,
      /// and its length and kind may depend on the unit attribute from the first pass. Finally the
      /// held ones are inserted back at their original positions.
      /// </summary>
      private void pBuildAtts(ObjectItemList<IAttribute> Atts, XmlElement AttsEl, IAppObject appObj)
      {
          string attName;
          string defaultvalue = null;
          bool bVisible = false;
          string snvtType = null;
          string attDependent;
          bool bunitd = false, bud = false, bprec = false, breal = false;
          IType snvt = null;
          IType snvtau = null;
          short cdbPos = 0;
          FWInfo fwInfo = null;
          bool bIsTool = false;
          float min = 0.0f;
          float max = 0.0f;
          Items.Attribute currAtt;
          byte length = 0;
          bool btypedep = false;
          TypeBuilder tpbldr = TypeBuilder.GetInstance();
          JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INameValueCouple<int, string>> units = null;
          List<XmlNode> uNodes = new List<XmlNode>();
          Dictionary<string, float> tDef = null;
          Dictionary<string, float> tMin = null;
          Dictionary<string, float> tMax = null;

          int index = 0;
          // There is room for exactly two held attributes; a third units or types element would
          // throw IndexOutOfRangeException.
          TempAtt[] inputs = new TempAtt[2];
          int itr = 0;

          BehaviorAttribute behavAtt = null;

          foreach (XmlNode xAttNode in AttsEl.ChildNodes)
          {
              if (xAttNode.NodeType == XmlNodeType.Element)
              {
                  if ((xAttNode.Name == XML_ELEM_ATT_UNITS) | (xAttNode.Name == XML_ELEM_ATT_TYPES))
                  {
                      attName = xAttNode.Name;

                      foreach (XmlAttribute att in xAttNode.Attributes)
                      {
                          switch (att.Name)
                          {
                              // The tool-only XML attribute sets the flag just by being present;
                              // its value is not read, and the flag is not cleared between the
                              // units and types elements.
                              case XML_ATT_TOOL_ONLY:
                                  bIsTool = true;
                                  break;
                          }
                      }

                      foreach (XmlNode currentNode in xAttNode.ChildNodes)
                      {
                          if (currentNode.NodeType == XmlNodeType.Element)
                          {
                              switch (currentNode.Name)
                              {
                                  case XML_ELEM_ITEM_CDB_POS:
                                      cdbPos = short.Parse(currentNode.FirstChild.Value);
                                      break;
                                  case XML_ELEM_ITEM_VISIBLE:
                                      bVisible = currentNode.FirstChild.Value.StringToBool();
                                      break;
                                  // A SNVT id builds a type here, but it is replaced below by the
                                  // behavior-attribute type built from the same node and type
                                  // name.
                                  case XML_ELEM_ITEM_SNVT_ID:
                                      snvtType = currentNode.FirstChild.Value;
                                      snvt = tpbldr.Build(snvtType);
                                      break;
                              }
                          }
                      }

                      // Only the units element supplies the unit ID list, which every
                      // unit-dependent attribute in the second pass receives.
                      if (xAttNode.Name == XML_ELEM_ATT_UNITS)
                          units = pCreateUnitIDList(xAttNode);
                      snvt = tpbldr.BuildBehaviorAttribute(xAttNode, snvtType, appObj.SwID);

                      // Tool-only attributes get no CDB field; the others get one as long as the
                      // behavior type, at the parsed position.
                      if (bIsTool)
                          fwInfo = null;
                      else
                          fwInfo = new FWInfo(eFwDBType.CDB, (byte)snvt.Length, cdbPos);

                      currAtt = new BehaviorAttribute(attName, bVisible, snvt, fwInfo);
                      currAtt.SetDefault();

                      BehaviorAttribute currBehavAtt = (BehaviorAttribute)currAtt;

                      // The attribute that reports IsUnit becomes the reference for unit-dependent
                      // attributes in the second pass; if both report it, the later one wins.
                      if (currBehavAtt.IsUnit)
                          behavAtt = currBehavAtt;

                      // Temporarily create unit and type attribute objects
                      // so that they are created before any attribute that
                      // is unit dependent or device dependent which is
                      // required in Tridium
                      inputs[index] = new TempAtt(currAtt, itr);
                      index++;
                  }

                  // itr counts every element child, not only units and types, so the held
                  // attribute's recorded position matches its slot in the final list.
                  itr++;
              }

          }

          foreach (XmlNode xAttNode in AttsEl.ChildNodes)
          {
              if (xAttNode.NodeType == XmlNodeType.Element &&
                  !((xAttNode.Name == XML_ELEM_ATT_UNITS) | (xAttNode.Name == XML_ELEM_ATT_TYPES)))
              {
                  // Per-attribute flags are reset here. Visibility, the differential flag, SNVT
                  // type name, default value, min, max and the three value dictionaries are not,
                  // so an element that omits them inherits the previous element's values.
                  snvt = null;
                  attDependent = "";
                  cdbPos = 0;
                  fwInfo = null;
                  bunitd = false;
                  btypedep = false;
                  bIsTool = false;
                  bprec = false;
                  breal = false;

                  attName = xAttNode.Name;
                  foreach (XmlAttribute att in xAttNode.Attributes)
                  {
                      switch (att.Name)
                      {
                          // A device-dependent attribute's value names the moVarTypes entry used
                          // as its type; unit-dependent, differential and KeepFloatStandard are
                          // parsed as booleans.
                          case XML_ATT_DEVICE_DEPENDENT:
                              btypedep = true;
                              attDependent = att.Value;
                              break;
                          case XML_ATT_UNIT_DEPENDENT:
                              bunitd = att.Value.StringToBool();
                              uNodes.Add(xAttNode);
                              break;
                          case XML_ATT_UNIT_DIFFERENTIAL:
                              bud = att.Value.StringToBool();
                              break;
                          case "KeepFloatStandard":
                              breal = att.Value.StringToBool();
                              break;
                          case XML_ATT_TOOL_ONLY:
                              bIsTool = true;
                              break;
                      }
                  }

                  foreach (XmlNode currentNode in xAttNode.ChildNodes)
                  {
                      if (currentNode.NodeType == XmlNodeType.Element)
                      {
                          switch (currentNode.Name)
                          {
                              case XML_ELEM_ITEM_CDB_POS:
                                  cdbPos = short.Parse(currentNode.FirstChild.Value);
                                  break;
                              case XML_ELEM_ITEM_VISIBLE:
                                  bVisible = currentNode.FirstChild.Value.StringToBool();
                                  break;
                              case XML_ELEM_ITEM_SNVT_ID:
                                  snvtType = currentNode.FirstChild.Value;
                                  snvt = tpbldr.Build(snvtType);
                                  break;
                              case XML_ELEM_ATT_DEFAULT_VALUE:
                              case XML_ELEM_ATT_DEFAULT_VALUE_1:
                                  // Both default-value element names are handled alike, and
                                  // FixDecimal is applied to the text before it is stored.
                                  defaultvalue = currentNode.FirstChild.Value.FixDecimal();
                                  break;
                              // Either a minimum or a maximum element makes this a ranged
                              // StandardAttribute; the bound not given keeps 0 or the previous
                              // element's value.
                              case XML_ELEM_ATT_MIN:
                                  bprec = true;
                                  min = float.Parse(currentNode.FirstChild.Value.FixDecimal());
                                  break;
                              case XML_ELEM_ATT_MAX:
                                  bprec = true;
                                  max = float.Parse(currentNode.FirstChild.Value.FixDecimal());
                                  break;
                              // Each child's tag becomes a key and its text the float value; a
                              // repeated tag throws from Dictionary.Add, and a fresh dictionary
                              // replaces the earlier one only when this element appears.
                              case XML_ELEM_ATT_DEF_VALUES:
                                  tDef = new Dictionary<string, float>();
                                  foreach (XmlNode xTmpNode in currentNode.ChildNodes)
                                  {
                                      if (xTmpNode.NodeType != XmlNodeType.Element)
                                          continue;
                                      float def = float.Parse(xTmpNode.FirstChild.Value.FixDecimal());
                                      tDef.Add(xTmpNode.Name, def);
                                  }
                                  break;
                              case XML_ELEM_ATT_MIN_VALUES:
                                  tMin = new Dictionary<string, float>();
                                  foreach (XmlNode xTmpNode in currentNode.ChildNodes)
                                  {
                                      if (xTmpNode.NodeType != XmlNodeType.Element)
                                          continue;
                                      float temp = float.Parse(xTmpNode.FirstChild.Value.FixDecimal());
                                      tMin.Add(xTmpNode.Name, temp);
                                  }
                                  break;
                              case XML_ELEM_ATT_MAX_VALUES:
                                  tMax = new Dictionary<string, float>();
                                  foreach (XmlNode xTmpNode in currentNode.ChildNodes)
                                  {
                                      if (xTmpNode.NodeType != XmlNodeType.Element)
                                          continue;
                                      float temp = float.Parse(xTmpNode.FirstChild.Value.FixDecimal());
                                      tMax.Add(xTmpNode.Name, temp);
                                  }
                                  break;
                          }
                      }

                  }

                  // For Tool only attributes, we do not create the field
                  // reference in the CDB
                  if (!bIsTool)
                  {
                      // Field length is 1 byte for device-dependent attributes. A unit-dependent
                      // one without KeepFloatStandard takes the length of the unit attribute's
                      // current type, or of its differential type when flagged. Any other takes
                      // the SNVT's length. KeepFloatStandard then forces 4, so a unit-dependent
                      // float-standard attribute with a 2-byte SNVT still gets 4.
                      if (btypedep)
                          length = 1;
                      else
                          if (bunitd && !breal)
                      {
                          // This branch needs a unit attribute from the first pass; with none,
                          // behavAtt is null and the call throws.
                          if (!bud)
                              snvtau = tpbldr.Build(behavAtt.CurrentState().TypeID);
                          else
                              snvtau = tpbldr.Build(behavAtt.CurrentState().DifferentialTypeID);
                          length = (byte)snvtau.Length;
                      }
                      else
                      {
                          // The element must carry its own SNVT id here, since snvt was reset to
                          // null above; a unit-dependent attribute that keeps float standard gets
                          // this rebuilt type as its unit type.
                          snvtau = tpbldr.Build(snvt.ID);
                          length = (byte)snvt.Length;
                      }

                      if (breal)
                          length = 4;

                      fwInfo = new FWInfo(eFwDBType.CDB, length, cdbPos);
                  }

                  // Device-dependent takes precedence over unit-dependent, which takes precedence
                  // over a min/max range.
                  if (btypedep)
                  {
                      if (moVarTypes == null)
                      { //Only for Tridium
                          currAtt = new HWAttribute(attName, bVisible, fwInfo, attDependent);
                      }
                      else
                      {
                          // The lookup key is the value of the device-dependent XML attribute.
                          snvt = moVarTypes[attDependent];

                          currAtt = new HWAttribute(attName, snvt, bVisible, fwInfo);
                          currAtt.SetDefault();
                      }
                  }
                  else
                  if (bunitd)
                  {
                      // A unit-dependent attribute receives the units element's list and the
                      // default, minimum and maximum dictionaries; no SetDefault call is made on
                      // it here.
                      currAtt = new UnitDependentAttribute(attName, snvtau, snvt, bVisible, fwInfo,
                          units, tDef, tMin, tMax, breal, bud);
                  }
                  else
                  if (bprec)
                  {
                      currAtt = new StandardAttribute(attName, snvt, bVisible, fwInfo, min, max);
                      currAtt.SetDefault(defaultvalue);
                  }
                  else
                  {
                      currAtt = new StandardAttribute(attName, snvt, bVisible, fwInfo);
                      currAtt.SetDefault(defaultvalue);
                  }
                  // LoadFields reads further data from the same node, and Key and Offset are
                  // cleared before the attribute is appended.
                  if (currAtt != null)
                  {
                      currAtt.LoadFields(xAttNode);
                      currAtt.Key = "";
                      currAtt.Offset = 0;
                      Atts.Add(currAtt);
                  }


              }
          }

          // Held attributes are inserted in ascending position order, which restores document
          // order. With elements A, Units, B, Types the second pass yields [A, B]; inserting Units
          // at 1 gives [A, Units, B], then Types at 3 gives [A, Units, B, Types]. Unused slots
          // hold a null attribute and are skipped.
          foreach (TempAtt tmp in inputs)
          {
              if (tmp.moAtt != null)
                  Atts.Insert(tmp.miIndex, tmp.moAtt);
          }
      }
      /// <summary>
      /// Reads unit IDs from a units element nested inside the given node. Each child's tag is the
      /// name and its text, parsed as an int, is the value. Without the nested element the result
      /// is an empty read-only list.
      /// </summary>
      private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INameValueCouple<int, string>> pCreateUnitIDList(XmlNode oAttNode)
      {
          List<INameValueCouple<int, string>> list = new List<INameValueCouple<int, string>>();
          XmlNode unitIDsNode = oAttNode.SelectSingleNode(XML_ELEM_ATT_UNITS);

          if (unitIDsNode != null)
          {
              string epSnvtID;
              string tmpTypeIdName;
              int tmpUnit;
              foreach (XmlNode xTmpNode in unitIDsNode.ChildNodes)
              {
                  epSnvtID = xTmpNode.FirstChild.Value;
                  tmpTypeIdName = xTmpNode.Name;
                  tmpUnit = int.Parse(epSnvtID);
                  list.Add(new NameValueCouple<int, string>(tmpTypeIdName, tmpUnit));
              }
          }
          return new ReadOnlyList<INameValueCouple<int, string>>(list);
      }

  }
