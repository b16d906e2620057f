/*
 * Turns a model of BACnet services and objects into hex-string memory images, with two hex digits
 * for each byte. _CompileAreas first writes the service and object records. While it does so, the
 * property handlers fill shared string, multistate and variable area builders as a side effect and
 * embed 2-byte offsets into those areas. A Compile overload then passes the non-null areas to
 * _AssembleAreas. That method prefixes a version/count header and one 6-byte descriptor per area,
 * giving its type, absolute offset and length, and produces either one image or a fixed image plus
 * a separate variable image. With logging on, the pieces are kept in fields so GetCompilingLog can
 * print them after Compile returns.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Runtime;

using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    /// <summary>
    /// Instance state is reused across Compile calls: each call resets the area builders in
    /// _CompileAreas, so only the most recent compilation can be logged or inspected.
    /// </summary>
    public class BACnetCompiler : IBACnetCompiler
    {
        #region Private Enums
        /// <summary>
        /// Each numeric value is written verbatim as the type byte of an area descriptor in
        /// _AssembleAreas, so renumbering a member changes the produced image.
        /// </summary>
        private enum eBACnetAreas
        {
            ServiceArea = 0,
            ObjectArea = 1,
            MultistateArea = 2,
            StringArea = 3,
            VariableArea = 4,
        }
        #endregion

        #region Private Consts
        /// <summary>
        /// These limits are compared against StringBuilder.Length, which counts hex characters (two
        /// per byte), plus the size of the piece being added.
        /// </summary>
        private const UInt16 MAX_SA_SIZE = UInt16.MaxValue;
        private const UInt16 MAX_VA_SIZE = UInt16.MaxValue;
        private const UInt16 MAX_MSA_SIZE = UInt16.MaxValue;

        /// <summary>
        /// HEADER_SIZE and DESCRIPTOR_SIZE feed the offset computation in _AssembleAreas: the
        /// header is a version byte plus a descriptor-count byte, and each descriptor is a type
        /// byte, a 3-byte offset and a 2-byte length.
        /// </summary>
        private const UInt16 HEADER_SIZE = 2;         // Byte
        private const UInt16 DESCRIPTOR_SIZE = 6;     // Byte
        /// <summary>
        /// Matches what _ProcessBACnetObj writes before the properties: 2-byte length, 1-byte CDB
        /// version, 4-byte object identifier and a 3-byte name reference (length byte plus 2-byte
        /// string-area offset), 10 bytes in all.
        /// </summary>
        private const UInt16 BACNET_OBJ_HEADER_SIZE = 10; // Byte
        #endregion

        #region Private Members
        /// <summary>
        /// Written as the first header byte of every assembled image. Nothing in the class changes
        /// it from 0.
        /// </summary>
        private Byte BACnetAreaVersion = 0;
        /// <summary>
        /// Each area builder holds hex text. Null means the area was never created during this
        /// compilation, so _AssembleAreas drops it and GetCompilingLog skips it.
        /// </summary>
        private StringBuilder _ServiceAreaExp = null;
        private StringBuilder _ObjectAreaExp = null;
        private StringBuilder _MultiStateAreaExp = null;
        private StringBuilder _StringAreaExp = null;
        private StringBuilder _VariableAreaExp = null;

        /// <summary>
        /// _bSeparatedExport is read only by GetCompilingLog, to choose between the
        /// fixed-plus-variable layout and the single-image layout.
        /// </summary>
        private bool _bLoggerEnabled = false;
        private bool _bSeparatedExport = false;
        /// <summary>
        /// The Generic pair is scratch output of _AssembleAreas. Compile moves it into the
        /// header/descriptor fields for the fixed (or complete) image and for the variable image.
        /// </summary>
        private StringBuilder _LoggerBACnetGenericHeaderExp = null;
        private StringBuilder _LoggerBACnetHeaderAreaExp = null;
        private StringBuilder _LoggerBACnetHeaderVarAreaExp = null;
        private StringBuilder _LoggerBACnetGenericDescriptorExp = null;
        private StringBuilder _LoggerBACnetDescriptorExp = null;
        private StringBuilder _LoggerBACnetDescriptorVarAreaExp = null;
        /// <summary>
        /// Filled by _CompileBACnetObjects with a per-object listing; it must be non-null before
        /// object compilation when logging is on, which Compile ensures.
        /// </summary>
        private StringBuilder _LoggerBACnetObjectArea = null;
        private StringBuilder _LoggerBACnetAreaExp = null;
        private StringBuilder _LoggerBACnetVarAreaExp = null;
        #endregion

        #region Constructor & Destructor
        /// <summary>
        /// Logging defaults to on here, but each Compile call overwrites _bLoggerEnabled with its
        /// EnableLogger argument.
        /// </summary>
        public BACnetCompiler()
        {
            this._bLoggerEnabled = true; 
            this._bSeparatedExport = false;

            // Reset Area
            this._ServiceAreaExp = null;
            this._ObjectAreaExp = null;
            this._MultiStateAreaExp = null;
            this._StringAreaExp = null;
            this._VariableAreaExp = null;
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Produces two images: the fixed one holds the service, object, multistate and string
        /// areas; the variable one holds only the variable area, with its own header and single
        /// descriptor, so its data starts at byte 8 (2 + 1 × 6).
        /// </summary>
        public void Compile(IBACnetCompilerInfo CompilerInfo, bool EnableLogger, ref StringBuilder FixedAreaExport, ref StringBuilder VariableAreaExport)
        {
            this._bLoggerEnabled = EnableLogger;

            if (this._bLoggerEnabled)
            {
                this._LoggerBACnetObjectArea = new StringBuilder();
                this._bSeparatedExport = true;
            }

            // Must run before assembly, because compiling objects is what fills the multistate,
            // string and variable builders that are listed next.
            this._CompileAreas(CompilerInfo);

            // Assemble Fixed Area
            List<KeyValuePair<eBACnetAreas, StringBuilder>> areas 
                = new List<KeyValuePair<eBACnetAreas, StringBuilder>>();
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.ServiceArea, this._ServiceAreaExp));
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.ObjectArea, this._ObjectAreaExp));
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.MultistateArea, this._MultiStateAreaExp));
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.StringArea, this._StringAreaExp));
            // The list order sets the descriptor order and the byte offsets, so the areas appear
            // in the image in exactly this sequence, minus any that are null.
            FixedAreaExport = this._AssembleAreas(areas);

            // SET LOGGER : Fixed Area
            if (this._bLoggerEnabled)
            {
                // _AssembleAreas overwrites the Generic fields on every call. Moving them out here
                // and nulling them keeps the second assembly below from replacing the fixed
                // image's header and descriptors.
                this._LoggerBACnetHeaderAreaExp = this._LoggerBACnetGenericHeaderExp;
                this._LoggerBACnetDescriptorExp = this._LoggerBACnetGenericDescriptorExp;
                this._LoggerBACnetAreaExp = FixedAreaExport;

                this._LoggerBACnetGenericHeaderExp = null;
                this._LoggerBACnetGenericDescriptorExp = null;
            }

            // Assemble Variable Area
            areas = new List<KeyValuePair<eBACnetAreas, StringBuilder>>();
            // A fresh list is needed because _AssembleAreas removes null entries from the list it
            // receives.
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.VariableArea, this._VariableAreaExp));
            // If no property wrote to the variable area, _VariableAreaExp is null and is removed,
            // so this image is just a 2-byte header with a descriptor count of 0.
            VariableAreaExport = this._AssembleAreas(areas);

            // SET LOGGER : Variable Area
            if (this._bLoggerEnabled)
            {
                this._LoggerBACnetHeaderVarAreaExp = this._LoggerBACnetGenericHeaderExp;
                this._LoggerBACnetDescriptorVarAreaExp = this._LoggerBACnetGenericDescriptorExp;
                this._LoggerBACnetVarAreaExp = VariableAreaExport;

            this._LoggerBACnetGenericHeaderExp = null;
            this._LoggerBACnetGenericDescriptorExp = null;
            }
        }

        /// <summary>
        /// Produces one image with all five areas behind a single header. The offsets of the
        /// variable area are then relative to this combined image.
        /// </summary>
        public void Compile(IBACnetCompilerInfo CompilerInfo, bool EnableLogger, ref StringBuilder BACnetAreaExport)
        {
            this._bLoggerEnabled = EnableLogger;

            if (this._bLoggerEnabled)
            {
                this._LoggerBACnetObjectArea = new StringBuilder();
                // Set only when logging is on; otherwise the value from an earlier call stays, but
                // GetCompilingLog reads it only when logging is on.
                this._bSeparatedExport = false;
            }

            this._CompileAreas(CompilerInfo);

            List<KeyValuePair<eBACnetAreas, StringBuilder>> areas
                = new List<KeyValuePair<eBACnetAreas, StringBuilder>>();
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.ServiceArea, this._ServiceAreaExp));
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.ObjectArea, this._ObjectAreaExp));
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.MultistateArea, this._MultiStateAreaExp));
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.StringArea, this._StringAreaExp));
            areas.Add(new KeyValuePair<eBACnetAreas, StringBuilder>
                (eBACnetAreas.VariableArea, this._VariableAreaExp));

            // Areas that stayed null are left out, and the descriptor count shrinks with them.
            BACnetAreaExport = this._AssembleAreas(areas);

            // SET LOGGER
            if (this._bLoggerEnabled)
            {
                this._LoggerBACnetHeaderAreaExp = this._LoggerBACnetGenericHeaderExp;
                this._LoggerBACnetDescriptorExp = this._LoggerBACnetGenericDescriptorExp;
                this._LoggerBACnetAreaExp = BACnetAreaExport;

                this._LoggerBACnetGenericHeaderExp = null;
                this._LoggerBACnetGenericDescriptorExp = null;
            }
        }

        /// <summary>
        /// Builds a readable report from the fields kept by the last Compile call. Each section
        /// prints its length in hex characters followed by its content, and sections whose builder
        /// is null are skipped.
        /// </summary>
        public StringBuilder GetCompilingLog()
        {
            StringBuilder res;

            // Depends on the EnableLogger value passed to the last Compile call, not on the
            // constructor default.
            if (this._bLoggerEnabled)
            {
                res = new StringBuilder();
                res.AppendLine("---=== BACnet Area Logger ===---");

                // HEADER of COMPLETE Area
                if (this._LoggerBACnetHeaderAreaExp != null)
                {
                    res.AppendLine();
                    res.AppendLine("Header Area (" + this._LoggerBACnetHeaderAreaExp.Length.ToString() + ") = "
                        + this._LoggerBACnetHeaderAreaExp);
                }

                if (this._LoggerBACnetDescriptorExp != null)
                {
                    // DESCRIPTOR of COMPLETE Area
                    res.AppendLine();
                    res.AppendLine("Descriptor Area (" + this._LoggerBACnetDescriptorExp.Length.ToString() + ") = "
                        + this._LoggerBACnetDescriptorExp);
                }

                if (this._ServiceAreaExp != null)
                {
                    // SERVICE Area
                    res.AppendLine();
                    res.AppendLine("Service Area (" + this._ServiceAreaExp.Length.ToString() + ") = "
                        + this._ServiceAreaExp);
                }

                if (this._ObjectAreaExp != null)
                {
                    // OBJECT Area
                    res.AppendLine();
                    // The object area is printed as the per-object listing collected during
                    // compilation rather than as raw hex.
                    res.AppendLine("Object Area (" + this._ObjectAreaExp.Length.ToString() + ")");
                    res.AppendLine(this._LoggerBACnetObjectArea.ToString());
                }

                if (this._MultiStateAreaExp != null)
                {
                    // MULTISTATE Area
                    res.AppendLine();
                    res.AppendLine("Multi State Area (" + this._MultiStateAreaExp.Length.ToString() + ") = "
                        + this._MultiStateAreaExp);
                }

                if (this._StringAreaExp != null)
                {
                    // STRING Area
                    res.AppendLine();
                    res.AppendLine("String Area (" + this._StringAreaExp.Length.ToString() + ") = "
                        + this._StringAreaExp);
                }

                // In the separated layout, the variable image has its own header and descriptor,
                // printed only in this branch.
                if (this._bSeparatedExport)
                {
                    res.AppendLine();
                    res.AppendLine("---");
                    res.AppendLine();

                    // HEADER of VARIABLE Area
                    if (this._LoggerBACnetHeaderVarAreaExp != null)
                    {
                        res.AppendLine("Header of Variable Area (" + this._LoggerBACnetHeaderVarAreaExp.Length.ToString() + ") = "
                            + this._LoggerBACnetHeaderVarAreaExp);
                    }

                    // DESCRIPTOR of VARIABLE Area
                    if (this._LoggerBACnetDescriptorVarAreaExp != null)
                    {
                        res.AppendLine();
                        res.AppendLine("Descriptor of Variable Area (" + this._LoggerBACnetDescriptorVarAreaExp.Length.ToString() + ") = "
                            + this._LoggerBACnetDescriptorVarAreaExp);
                    }
                }

                if (this._VariableAreaExp != null)
                {
                    // VARIABLE Area
                    res.AppendLine();
                    res.AppendLine("Variable Area (" + this._VariableAreaExp.Length.ToString() + ") = "
                        + this._VariableAreaExp);
                }
                
                res.AppendLine();
                res.AppendLine();
                res.AppendLine("--- BACnet Complete Area ---");
                res.AppendLine();

                // The final block repeats the assembled image or images as returned to the caller.
                if (this._LoggerBACnetAreaExp != null)
                {
                    // COMPLETE Area
                    if (this._bSeparatedExport)
                    {
                        res.AppendLine("Fixed Area (" + this._LoggerBACnetAreaExp.Length.ToString() + ") = "
                            + this._LoggerBACnetAreaExp);

                        if (this._LoggerBACnetVarAreaExp != null)
                        {
                            res.AppendLine();
                            res.AppendLine("Variable Area (" + this._LoggerBACnetVarAreaExp.Length.ToString() + ") = "
                                + this._LoggerBACnetVarAreaExp);
                        }
                    }
                    else
                    {
                        res.AppendLine("Complete Area (" + this._LoggerBACnetAreaExp.Length.ToString() + ") = "
                            + this._LoggerBACnetAreaExp);
                    }
                }
            }
            else
            {
                // Returned instead of a log when the last Compile call had EnableLogger false.
                res = new StringBuilder("Logger Not Enabled. Set Logger Enabled = true inside compile constructor");
            }

            return res;
        }
        #endregion

        #region Private Methods : Compile Areas
        /// <summary>
        /// Packs the areas as header + descriptors + data. Example with four areas: data starts at
        /// 2 + 4 × 6 = 26; if the first area is 10 bytes, its descriptor holds offset 00001A and
        /// length 000A, and the second area's offset is 000024. The passed list is modified.
        /// </summary>
        private StringBuilder _AssembleAreas(List<KeyValuePair<eBACnetAreas, StringBuilder>> Areas)
        {
            StringBuilder res = new StringBuilder();

            // Remove empty areas
            List<KeyValuePair<eBACnetAreas, StringBuilder>> areasToRemove
                = new List<KeyValuePair<eBACnetAreas, StringBuilder>>();
            // Null entries are collected first and removed afterwards, so the list is never
            // changed while it is being indexed.
            for (int i = 0; i < Areas.Count; i++)
            {
                KeyValuePair<eBACnetAreas, StringBuilder> KVP = Areas[i];
                if (KVP.Value == null)
                    areasToRemove.Add(Areas[i]);
            }

            for (int i = 0; i < areasToRemove.Count; i++)
                Areas.Remove(areasToRemove[i]);

                
            // Get the Numbers of DESCRIPTOR 
            int numOfDescriptor = Areas.Count;

            // Calculating the start of Area
            int startOfArea = HEADER_SIZE
                + (numOfDescriptor * DESCRIPTOR_SIZE);

            // Create DESCRIPTOR area
            StringBuilder descriptorArea = new StringBuilder();

            // Descriptor i is written while res still holds only the earlier areas, so res.Length
            // / 2 is the byte count already placed before area i.
            for (int i = 0; i < Areas.Count; i++)
            {
                // Type
                descriptorArea.Append(((byte)Areas[i].Key).ToString("X2"));

                // The offset is absolute from the start of the image, which is why the header and
                // descriptor bytes are added; X6 writes it as 3 bytes.
                UInt32 Offset = (UInt32)(startOfArea + (res.Length / 2));
                descriptorArea.Append(Offset.ToString("X6"));
                // Length is in bytes (hex characters / 2), written as 2 bytes.
                descriptorArea.Append((Areas[i].Value.Length / 2).ToString("X4"));

                res.Append(Areas[i].Value);
            }

            // Create HEADER
            StringBuilder headerArea = new StringBuilder();
            
            // Create HEADER : VERSION
            headerArea.Append(this.BACnetAreaVersion.ToString("X2"));

            // Add DESCRIPTOR
            headerArea.Append(numOfDescriptor.ToString("X2"));
            
            // Copies are stored, so the logger keeps the header and descriptor text as it was
            // before it is prefixed onto the returned builder.
            if (this._bLoggerEnabled)
            {
                this._LoggerBACnetGenericHeaderExp = new StringBuilder(headerArea.ToString());
                this._LoggerBACnetGenericDescriptorExp = new StringBuilder(descriptorArea.ToString());
            }

            // Descriptors are prefixed to the area data, then the header to both, giving header,
            // descriptors, data in one builder.
            return headerArea.Append(descriptorArea.Append(res));
        }

        /// <summary>
        /// The multistate, string and variable areas are cleared here because the property handlers
        /// only create them lazily and append to them; without the reset, a second Compile would
        /// continue the previous image.
        /// </summary>
        private void _CompileAreas(IBACnetCompilerInfo CompilerInfo)
        {
            this._MultiStateAreaExp = null;
            this._StringAreaExp = null;
            this._VariableAreaExp = null;

            // Services are compiled before objects, so strings and variable entries from service
            // properties get the lower offsets in the shared areas.
            this._ServiceAreaExp = this._CompileBACnetServices(CompilerInfo.Services);
            // The service and object areas are assigned directly and become null only when the
            // corresponding input list is null.
            this._ObjectAreaExp = this._CompileBACnetObjects(CompilerInfo.BACnetObjects);
            
            // String and Multistate Area are buil ing the other method
        }
        #endregion

        #region Private Methods : Process Object
        /// <summary>
        /// Returns null for a null list, which drops the object area from the image. Otherwise it
        /// writes a 2-byte object count and then each object record in the order left by
        /// Utils.SortByObjectType.
        /// </summary>
        private StringBuilder _CompileBACnetObjects(List<IBACnetCompilerObj> BACnetObjects)
        {
            StringBuilder res = null;
            StringBuilder objExp = null;

            if (BACnetObjects != null)
            {
                // Sorting Object to get ethe order Object Type
                Utils.SortByObjectType(BACnetObjects);
                
                // Crete Header : add the number of Object
                res = new StringBuilder(BACnetObjects.Count.ToString("X4"));

                // SET : LOGGER
                if (this._bLoggerEnabled)
                {
                    // Requires _LoggerBACnetObjectArea to have been created by Compile, which
                    // happens whenever logging is on.
                    this._LoggerBACnetObjectArea.AppendLine("Header : " + res.ToString());
                }

                for (int i = 0; i < BACnetObjects.Count; i++)
                {
                    // SET : LOGGER 
                    if (this._bLoggerEnabled)
                    {
                        this._LoggerBACnetObjectArea.Append("Obj" + i.ToString("D3"));
                        this._LoggerBACnetObjectArea.Append(" - Type = " + BACnetObjects[i].ObjectType.ToString());
                        this._LoggerBACnetObjectArea.Append(" - Instance Num = " + BACnetObjects[i].ObjectInstanceNumber.ToString());
                        this._LoggerBACnetObjectArea.Append(" - Name = " + BACnetObjects[i].ObjectName);
                    }

                    // Each object record carries its own 2-byte length, so records are
                    // concatenated with no separator.
                    objExp = this._ProcessBACnetObj(BACnetObjects[i]);

                    // SET : LOGGER
                    if (this._bLoggerEnabled)
                    {
                        this._LoggerBACnetObjectArea.AppendLine("\n   Export : " + objExp.ToString());
                    }
                        
                    // Add Object to Object Area
                    res.Append(objExp);
                }
            }

            return res;
        }

        /// <summary>
        /// Places each property at its CDB_Position, counted in bytes from the record start,
        /// including the 10-byte header. Gaps are zero-filled, and an overlap throws
        /// WrongCDB_Position. Example: with the body empty and a property at CDB_Position 14, the
        /// gap is 14 − 10 − 0 = 4, so "00000000" comes first.
        /// </summary>
        private StringBuilder _ProcessBACnetObj(IBACnetCompilerObj BACnetObj)
        {
            StringBuilder objExp = new StringBuilder();

            // Sorting Property List by Position of CDB
            Utils.SortByCDB_Position(BACnetObj.Properties);

            StringBuilder propExp = null;

            // Process Property
                for (int i = 0; i < BACnetObj.Properties.Count; i++)
                {
                    // Properties are processed in the order set by Utils.SortByCDB_Position; the
                    // gap arithmetic relies on positions arriving in ascending order, since a
                    // lower position after a higher one gives a negative gap.
                    propExp = this._ProcessBACnetObjProperty(BACnetObj.Properties[i]);

                    // If Object has Propetie are already process
                    if (propExp != null)
                    {
                        // Calculate the error between Property Object Model Position and Prpoerty Export area
                        int fillErrLen = BACnetObj.Properties[i].CDB_Position
                            - BACNET_OBJ_HEADER_SIZE
                            - (objExp.Length / 2);

                        // If there is a bad calculation the computing fail
                        if (fillErrLen < 0)
                        {
                            throw new BACnetCompilerException(
                                eBACnetCompilerError.WrongCDB_Position,
                                "Object = " + BACnetObj.ObjectName
                                    + " #" + BACnetObj.ObjectInstanceNumber.ToString()
                                    + "\nProperty = " + i.ToString());
                        }

                        // FILL : with zero
                        for (int j = 0; j < fillErrLen; j++)
                        {
                            // Each iteration appends one zero byte, so the body reaches exactly
                            // the property's position before the property is appended.
                            objExp.Append("00");
                        }

                        // Append Prop
                        objExp.Append(propExp);
                    }
                    else
                    {
                        // A null result means no handler matched the property's type; the
                        // exception message carries that runtime type name.
                        throw new BACnetCompilerException(
                            eBACnetCompilerError.PropertyUnknown,
                            BACnetObj.Properties[i].GetType().ToString());
                    }
                }


            // Process Header
            StringBuilder res = new StringBuilder();
            // The stored length counts the 10 header bytes plus the body. The UInt16 cast keeps
            // only the low 16 bits of the sum.
            UInt16 objLen = (UInt16)
                (BACNET_OBJ_HEADER_SIZE + (objExp.Length / 2));     // Add Header length (10)
            res.Append(objLen.ToString("X4"));

            // Add Version of CDB
            res.Append(BACnetObj.CDB_Version.ToString("X2"));

            // Process ObjectIdentifier (4 Byte)
            UInt32 objID = 0;
            // Object type occupies bits 22–31 after masking to 10 bits; the instance number is
            // ORed into the lower bits unmasked. Example: type 2, instance 5 gives 0x00800005.
            objID = ((UInt32)(BACnetObj.ObjectType & 0x3FF)) << 22;  // Set Object ID (Object Type)
            objID |= BACnetObj.ObjectInstanceNumber;                 // Set Object Instance
            res.Append(objID.ToString("X8"));

            // Add Object Name
            res.Append(this._AddStringToStringArea(BACnetObj.ObjectName));          // (int) Index
                
            // The header is written last but placed first: length, CDB version, identifier and
            // name reference, then the property body.
            return res.Append(objExp);
        }

        /// <summary>
        /// The interface checks run in this order and the first match decides the encoding. A
        /// property matching none returns null, which both callers turn into a PropertyUnknown
        /// exception.
        /// </summary>
        private StringBuilder _ProcessBACnetObjProperty(IBACnetCompilerProp BACnetObjProp)
        {
            StringBuilder res = null;

            // If Utils.ConstValueToHexString gives null for a constant, that null also reaches the
            // callers as PropertyUnknown.
            if (BACnetObjProp is IBACnetCompilerPropConst)
            {
                res = this._ProcessBACnetPropertyConst((IBACnetCompilerPropConst)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropMSA)
            {
                res = this._ProcessBACnetPropertyMSA((IBACnetCompilerPropMSA)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropSA)
            {
                res = this._ProcessBACnetPropertySA((IBACnetCompilerPropSA)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropVA)
            {
                res = this._ProcessBACnetPropertyVA((IBACnetCompilerPropVA)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropSVA)
            {
                res = this._ProcessBACnetPropertySVA((IBACnetCompilerPropSVA)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropRef)
            {
                res = this._ProcessBACnetPropertyRef((IBACnetCompilerPropRef)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropPolarity)
            {
                res = this._ProcessBACnetPropertyPolarity((IBACnetCompilerPropPolarity)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropHwObjFlags)
            {
                res = this._ProcessBACnetPropertyHwObjFlags((IBACnetCompilerPropHwObjFlags)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropObjID)
            {
                res = this._ProcessBACnetPropertyObjID((IBACnetCompilerPropObjID)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropNotificationPrio)
            {
                res = this._ProcessBACnetPropertyNotificationPrio((IBACnetCompilerPropNotificationPrio)BACnetObjProp);
            }
            else if (BACnetObjProp is IBACnetCompilerPropEventFlags)
            {
                res = this._ProcessBACnetPropertyEvebtFlags((IBACnetCompilerPropEventFlags)BACnetObjProp);
            }
            

            return res;
        }
        #endregion

        #region Private Methods : Process Services
        /// <summary>
        /// Service records are concatenated with no count, length or separator, unlike the object
        /// area. A null list gives null and drops the service area; an empty list gives an empty
        /// but present area.
        /// </summary>
        private StringBuilder _CompileBACnetServices(List<IBACnetCompilerService> BACnetServices)
        {
            StringBuilder res = null;

            if (BACnetServices != null)
            {
                res = new StringBuilder();

                for (int i = 0; i < BACnetServices.Count; i++)
                {
                    res.Append(this._ProcessBACnetServicesService(BACnetServices[i]));
                }
            }

            return res;
        }

        /// <summary>
        /// Uses the same placement and zero-fill rules as _ProcessBACnetObj, but CDB_Position is
        /// counted from the start of this service record because there is no header. Example:
        /// positions 0 and 4, where the first property is 2 bytes, give a 2-byte fill between them.
        /// </summary>
        private StringBuilder _ProcessBACnetServicesService(IBACnetCompilerService Service)
        {
            StringBuilder res = new StringBuilder();

            // Sorting Property List by Position of CDB
            Utils.SortByCDB_Position(Service.Properties);

            StringBuilder propExp = null;

            // Process Property
            for (int i = 0; i < Service.Properties.Count; i++)
            {
                // Service properties go through the same dispatcher as object properties, so
                // strings, multistate entries and variable entries from services land in the same
                // shared areas.
                propExp = this._ProcessBACnetObjProperty(Service.Properties[i]);

                // If Object has Propetie are already process
                if (propExp != null)
                {
                    // Calculate the error between Property Object Model Position and Prpoerty Export area
                    int fillErrLen = Service.Properties[i].CDB_Position
                        - (res.Length / 2);

                    // If there is a bad calculation the computing fail
                    if (fillErrLen < 0)
                    {
                        throw new BACnetCompilerException(
                            eBACnetCompilerError.WrongCDB_Position,
                            "Service : Property = " + i.ToString());
                    }

                    // FILL : with zero
                    for (int j = 0; j < fillErrLen; j++)
                    {
                        res.Append("00");
                    }

                    // Append Prop
                    res.Append(propExp);
                }
                else
                {
                    throw new BACnetCompilerException(
                        eBACnetCompilerError.PropertyUnknown,
                        Service.Properties[i].GetType().ToString());
                }
            }

            // The record ends right after its last property; nothing pads it to a fixed size.
            return res;
        }
        #endregion

        #region Private Methods : Process Property
        /// <summary>
        /// The constant's hex text is embedded directly in the record, with no offset indirection.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyConst(IBACnetCompilerPropConst BACnetConstProperty)
        {
            // Get BACnet Properity Value
            StringBuilder res = Utils.ConstValueToHexString(BACnetConstProperty);

            return res;
        }

        /// <summary>
        /// The record receives a 3-byte reference: a length byte followed by the 2-byte string-area
        /// offset.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertySA(IBACnetCompilerPropSA BACnetSAProperty)
        {
            return this._AddStringToStringArea(BACnetSAProperty.PropertyValue);
        }

        /// <summary>
        /// Builds a block of 4-byte entries (state key, string length, 2-byte string-area offset),
        /// stores the block once in the multistate area, and returns the block's 2-byte offset for
        /// the record.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyMSA(IBACnetCompilerPropMSA BACnetMSAProperty)
        {
            if (BACnetMSAProperty.PropertyValue != null)
            {
                StringBuilder res = new StringBuilder();
                StringBuilder tmpStrHex = new StringBuilder();

                // Every state text is added to the string area before the block is stored, so
                // string offsets are fixed before deduplication of the whole block.
                for (int i = 0; i < BACnetMSAProperty.PropertyValue.Count; i++)
                {
                    res.Append(BACnetMSAProperty.PropertyValue[i].Key.ToString("X2"));
                    Int32 stringLen = Utils.StringToUnicodeHexString(BACnetMSAProperty.PropertyValue[i].Value, ref tmpStrHex);
                    StringBuilder strOffs = this._AddUnicodeStringToStringArea(ref tmpStrHex, stringLen);
                    res.Append(stringLen.ToString("X2"));
                    res.Append(strOffs);
                }

                // Identical state tables share one copy, because _AddStringToMultiStateArea
                // returns the existing offset when the same hex block is already present.
                return this._AddStringToMultiStateArea(res);
            }
            else
            {
                // No Multistate value for state transition table
                return new StringBuilder("0000");
            }
        }

        /// <summary>
        /// The value itself goes to the variable area, and the record holds only its 2-byte offset
        /// there. Variable entries are not deduplicated: each property gets its own copy.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyVA(IBACnetCompilerPropVA BACnetVAProperty)
        {
            // Get BACnet Properity Value
            StringBuilder propExp = Utils.ConstValueToHexString(BACnetVAProperty);
            // A null conversion means the value's type is not supported, reported as
            // VA_UnknownType with that type's name.
            if (propExp == null)
            {
                String exceptionMsg = BACnetVAProperty.PropertyValue.GetType().ToString();
                throw new BACnetCompilerException(
                    eBACnetCompilerError.VA_UnknownType, 
                    exceptionMsg);
            }

            // return Offset of Variable Area
            return this._AddStringToVariableArea(propExp);
        }

        /// <summary>
        /// Builds a fixed-size slot in the variable area: a length byte, the string, then
        /// zero-filled 2-byte units until StringLength units are reached. The record receives the
        /// slot's offset.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertySVA(IBACnetCompilerPropSVA BACnetSVAProperty)
        {
            // First Byte = string length in byte, then the string
            StringBuilder strExp = new StringBuilder();
            Utils.StringToUnicodeHexString(BACnetSVAProperty.PropertyValue.ToString(), ref strExp);

            StringBuilder res = new StringBuilder();
            // The length byte is two bytes per character, and the Byte cast keeps only the low 8
            // bits of that count.
            res.Append(((Byte)(BACnetSVAProperty.PropertyValue.Length * 2)).ToString("X2"));
            res.Append(strExp);

            // res.Length / 4 counts 2-byte units, including the 1-byte length prefix, rounded
            // down. Example: if "AB" yields four hex digits per character, res is 10 characters,
            // so with StringLength 4 two "0000" units are added.
            int fillLen = BACnetSVAProperty.StringLength - (res.Length / 4);
            if (fillLen >= 0)
            {
                // Fill with nul
                while (fillLen-- > 0)
                    res.Append("0000");
            }
            else
            {
                // Raised when the string and prefix already use more units than StringLength
                // allows; a zero fill is accepted.
                throw new BACnetCompilerException(eBACnetCompilerError.StringExceedMaxSpace);
            }

            return this._AddStringToVariableArea(res);
        }

        /// <summary>
        /// The reference value is copied as already-formatted hex text, followed by a factor byte
        /// and, for the PVswIO variant only, a commandable byte of 01 or 00.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyRef(IBACnetCompilerPropRef BACnetRefProperty)
        {
            // Add Reference Value
            StringBuilder res = new StringBuilder(BACnetRefProperty.PropertyValue);
            
            // Add Factor
            res.Append(BACnetRefProperty.Factor.ToString("X2"));

            if (BACnetRefProperty is IBACnetCompilerPropRefPVswIO)
            {
                Byte isCommandable = (Byte)(
                    ((IBACnetCompilerPropRefPVswIO)BACnetRefProperty).IsCommandable
                    ? 1 
                    : 0);
                res.Append(isCommandable.ToString("X2"));
            }

            return res;
        }

        /// <summary>
        /// A reference value is written as reference plus factor, without the commandable byte. A
        /// constant is left-padded with zero bytes to Length bytes. Any other value type gives an
        /// empty, non-null result, so nothing is written and no exception is raised.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyPolarity(IBACnetCompilerPropPolarity BACnetPolarityProperty)
        {
            StringBuilder res = new StringBuilder();
            IBACnetCompilerProp propValue = BACnetPolarityProperty.PropertyValue;

            if (propValue is IBACnetCompilerPropRef)
            {
                IBACnetCompilerPropRef refToAdd = (IBACnetCompilerPropRef)propValue;
                // Append Ref
                res.Append(refToAdd.PropertyValue);
                res.Append(refToAdd.Factor.ToString("X2"));
            }
            else if (propValue is IBACnetCompilerPropConst)
            {
                IBACnetCompilerPropConst constToAdd = (IBACnetCompilerPropConst)propValue;
                StringBuilder constConstExp = this._ProcessBACnetPropertyConst(constToAdd);

                // Get length to FILL : the property value size in byte
                int propFillLen = (BACnetPolarityProperty.Length * 2) - constConstExp.Length;
                // Each step adds one zero byte for two missing hex characters. Example: Length 2
                // and constant "01" give fill 2 and the result "0001". A constant longer than
                // Length is neither padded nor cut.
                for (int i = 0; i < propFillLen; i += 2)
                {
                    res.Append("00");
                }

                // Add Const
                res.Append(constConstExp);
            }

            return res;
        }

        /// <summary>
        /// The flags value is written as a single byte directly in the record.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyHwObjFlags(IBACnetCompilerPropHwObjFlags BACnetHwObjFlagsProperty)
        {
            StringBuilder res = new StringBuilder(BACnetHwObjFlagsProperty.PropertyValue.ToString("X2"));

            return res;
        }

        /// <summary>
        /// Packs the same 32-bit identifier layout as the object header: 10-bit type in the top
        /// bits, instance ORed below. The list-object-reference variant appends a 2-byte property
        /// ID.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyObjID(IBACnetCompilerPropObjID BACnetObjectIDProperty)
        {
            UInt32 objIDValue = 0;
            objIDValue = ((UInt32)(BACnetObjectIDProperty.PropertyValue & 0x3FF)) << 22; // Set Object ID (Object Type)
            objIDValue |= BACnetObjectIDProperty.ObjectInstanceNumber;                   // Set Object Instance

            StringBuilder res = new StringBuilder(objIDValue.ToString("X8"));

            if (BACnetObjectIDProperty is IBACnetCompilerPropObjIDListObjRef)
            {
                // Note : Add Paramenter Property PV : 2 Byte
                res.Append(((IBACnetCompilerPropObjIDListObjRef)BACnetObjectIDProperty).PropertyID.ToString("X4"));
            }
                        
            return res;
        }

        /// <summary>
        /// Packs three 1-byte priorities into a 4-byte word with the low byte left 0, stores it in
        /// the variable area, and returns its offset. Example: off-normal 3, fault 5, normal 7 give
        /// 03050700.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyNotificationPrio(IBACnetCompilerPropNotificationPrio BACnetNotPrioProperty)
        {
            UInt32 notPrioExp = 0;

            // Set OFF_NORMAL MSB
            notPrioExp = ((UInt32)(BACnetNotPrioProperty.ToOffNormal & 0xFF)) << 24; // Set OFF_NORMAL (1 Byte) MSB
            
            // Set FAULT
            notPrioExp |= ((UInt32)(BACnetNotPrioProperty.ToFault & 0xFF)) << 16;    // Set Fault (1 Byte)
            
            // Set NORMAL 
            notPrioExp |= ((UInt32)(BACnetNotPrioProperty.ToNormal & 0xFF)) << 8;    // Set NORMAL (1 Byte)

            StringBuilder res = new StringBuilder(notPrioExp.ToString("X8"));
            
            return this._AddStringToVariableArea(res);
        }

        /// <summary>
        /// Packs one byte: EventEnable in bits 4–7, Ack in bit 2, NotifyType in bits 0–1, with bit
        /// 3 left 0. Example: EventEnable 7, Ack 1, NotifyType 2 give 0x76.
        /// </summary>
        private StringBuilder _ProcessBACnetPropertyEvebtFlags(IBACnetCompilerPropEventFlags BACnetEventFlagsProperty)
        {

            // Set Event Flags (1 Byte)
            // 76      54      32      10
            // x       4 Bit   x       2 Bit 


            Byte flags = 0;

            // 4 Bit : [4;5;6;7]
            flags |= (Byte)((((Byte)BACnetEventFlagsProperty.EventEnable) & 0x0F) << 4);

            // 1 Bit : [2]
            flags |= (Byte)((((Byte)BACnetEventFlagsProperty.Ack) & 0x1) << 2);

            // 2 Bit : [0;1]
            flags |= (Byte)(((Byte)BACnetEventFlagsProperty.NotifyType) & 0x3);

            StringBuilder res = new StringBuilder(flags.ToString("X2"));

            return res;
        }
        #endregion

        #region Private Methods : Add Part to Area
        /// <summary>
        /// Returns a 3-byte reference: the length reported by Utils.StringToUnicodeHexString as one
        /// byte, then the 2-byte offset of the converted text in the string area.
        /// </summary>
        private StringBuilder _AddStringToStringArea(String StringToAdd)
        {
            StringBuilder res = new StringBuilder();
            StringBuilder unicodeHexString = new StringBuilder();
            Int32 strLen = Utils.StringToUnicodeHexString(StringToAdd, ref unicodeHexString);

            res.Append(strLen.ToString("X2"));
            res.Append(this._AddUnicodeStringToStringArea(ref unicodeHexString, strLen));

            return res;
        }

        /// <summary>
        /// Creates the string area on first use, reuses the offset of any identical hex text
        /// already present, or appends the text and returns its starting byte offset. Throws
        /// SA_Full when the space check fails.
        /// </summary>
        private StringBuilder _AddUnicodeStringToStringArea(ref StringBuilder UnicodeString, int Len)
        {
            if (this._StringAreaExp == null)
            {
                this._StringAreaExp = new StringBuilder();
            }

            StringBuilder strOffs;
            // The Boolean tells whether the pattern was found and the UInt16 gives its offset. On
            // a hit nothing is appended, so identical strings share storage.
            KeyValuePair<Boolean, UInt16> index = Utils.IsPatternContained(ref this._StringAreaExp, ref UnicodeString);

            // Check if the string is already present
                if (index.Key == false)
                {
                    // Check if the is still some space
                    if (this._StringAreaExp.Length + Len < MAX_SA_SIZE)
                    {
                    // Setting string offset value.
                    strOffs = new StringBuilder((this._StringAreaExp.Length / 2).ToString("X4"));

                    // Append new string to string Area
                        this._StringAreaExp.Append(UnicodeString);
                    }
                    else
                    {
                        // The area is left unchanged when this is thrown.
                        throw new BACnetCompilerException(
                            eBACnetCompilerError.SA_Full);
                    }
                }
                else
                {
                // If already present use the strings offset
                    strOffs = new StringBuilder(((UInt16)index.Value).ToString("X4"));
            }
            
            // The offset is the byte position (hex characters / 2) where the string starts,
            // written as 2 bytes.
            return strOffs;
        }

        /// <summary>
        /// Follows the same find-or-append pattern as the string area, applied to whole state-table
        /// blocks, and throws MSA_Full when the space check fails.
        /// </summary>
        private StringBuilder _AddStringToMultiStateArea(StringBuilder StatesToAdd)
        {
            if (this._MultiStateAreaExp == null)
            {
                this._MultiStateAreaExp = new StringBuilder();
            }

            StringBuilder offs;
            KeyValuePair<Boolean, UInt16> index = Utils.IsPatternContained(ref this._MultiStateAreaExp, ref StatesToAdd);

            // Check if the string is already present
            if (index.Key == false)
            {
                // Check if the is still some space
                if (this._MultiStateAreaExp.Length + StatesToAdd.Length < MAX_MSA_SIZE)
                {
                    // Setting string offset value.
                    offs = new StringBuilder((this._MultiStateAreaExp.Length / 2).ToString("X4"));

                    // Append new string to string Area
                    this._MultiStateAreaExp.Append(StatesToAdd);
                }
                else
                {
                    throw new BACnetCompilerException(
                        eBACnetCompilerError.MSA_Full);
                }
            }
            else
            {
                // If already present use the strings offset
                offs = new StringBuilder(((UInt16)index.Value).ToString("X4"));
            }

            return offs;
        }

        /// <summary>
        /// Always appends and never searches for an existing copy. The offset is captured before
        /// the append, so it points at the start of the new entry. Throws VA_Full when the space
        /// check fails, leaving the area unchanged.
        /// </summary>
        private StringBuilder _AddStringToVariableArea(StringBuilder ObjectToAdd)
        {
            if (this._VariableAreaExp == null)
            {
                this._VariableAreaExp = new StringBuilder();
            }

            int objOffset = this._VariableAreaExp.Length / 2;

            if (this._VariableAreaExp.Length + ObjectToAdd.Length < MAX_VA_SIZE)
            {
                this._VariableAreaExp.Append(ObjectToAdd);
            }
            else
            {
                throw new BACnetCompilerException(
                    eBACnetCompilerError.VA_Full);
            }

            // Written as 2 bytes, so the record can address the first 65535 bytes of the variable
            // area.
            return new StringBuilder(objOffset.ToString("X4"));
        }
        #endregion
    }
}
