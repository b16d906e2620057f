/*
 * Keeps one process-wide pool that turns a software id into a serialized template object, choosing
 * a factory by id and caching the result. The private constructor registers one factory per
 * eObjectCategory, all reading from the database's objects path. GetTemplateAppObjectStream picks
 * a factory through pGetFactory, builds the object, marks it as a template, links every item back
 * to it and serializes it with CloningUtility. The stream is stored by id, and later requests
 * return the same Stream instance without rebuilding. SetIsIOMApplication must be called before
 * the first request for an IOM id, since the flag decides the factory and a cached result is not
 * rebuilt.
 */
#region Using Directives
using System.Collections.Generic;
using System.IO;
using System.Xml.XPath;
using JALBERIO.Common;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.Common.Types;
using JALBERIO.FX.Objects.Items;


#endregion

namespace JALBERIO.FX.Objects.Factories
{
    public class ObjectPool
    {
        #region Constants
        /// <summary>
        /// Attributes element
        /// </summary>
        private const string XML_ELEM_OBJ_ATTS = "Attributes";
        private const string XML_ATT_DEVICE_DEPENDENT = "DeviceDependent";
        private const string XML_ATT_SUPP_REFRIGERANT = "SupportedRefrigerant";

        #endregion

        #region Fields
        /// <summary>
        /// Created lazily by GetInstance or CreateInstance and cleared by FreeInstance; clearing
        /// also drops the stream cache, which lives on the instance.
        /// </summary>
        private static ObjectPool _theInstance;
        
        /// <summary>
        /// Defaults to false, so IOM ids map to the virtual-object factory until
        /// SetIsIOMApplication(true) is called.
        /// </summary>
        bool m_IsIOMApplication;
        
        /// <summary>
        /// Dictionary to access to diferent app object's factories.
        /// </summary>
        private Dictionary<eObjectCategory, ObjectFactory> m_Factories;

        private DBConnections m_db;
        #endregion

        #region Constructors
        /// <summary>
        /// GetInstance and CreateInstance behave the same: each returns the existing pool, creating
        /// it on the first call.
        /// </summary>
        public static ObjectPool GetInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new ObjectPool();
            }
            
            return _theInstance;
        }

        public static ObjectPool CreateInstance()
        {
            if (_theInstance == null)
            {
                _theInstance = new ObjectPool();
            }
        
            return _theInstance;
        }

        /// <summary>
        /// The next GetInstance or CreateInstance call builds a fresh pool, rerunning the
        /// constructor with an empty cache.
        /// </summary>
        public static void FreeInstance()
        {
            _theInstance = null;
        }

        /// <summary>
        /// Keyed by the id exactly as passed in, while pGetFactory upper-cases it, so "o_macro" and
        /// "O_MACRO" get separate entries built by the same factory.
        /// </summary>
        private Dictionary<string, Stream> m_oDictAppObjectStreams = new Dictionary<string, Stream>();

        private ObjectPool()
        {
            m_db = DBConnections.GetInstance();
            TypeBuilder.CreateInstance();


            // All nine eObjectCategory values are registered, so category lookups in pGetFactory
            // and GetObjectFactory always find a factory.
            m_Factories = new Dictionary<eObjectCategory, ObjectFactory>();
            m_Factories.Add(eObjectCategory.Native, new NativeObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.Hardware, new HwObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.Gateway, new GatewayObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.PLC, new PLCObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.XtXp, new XTXPObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.RoomSensor, new RoomSensorObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.Macro, new MacroObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.FailRelHw, new FailRelHwObjectFactory(m_db.ObjectsPath));
            m_Factories.Add(eObjectCategory.IOMVirtualObject, new IOMVirtualObjectFactory(m_db.ObjectsPath));
        }
        #endregion   
    
        #region Other methods

        /// <summary>
        /// Build an stream from this myObject template.
        /// </summary>
        /// <param name="strSwId">swID of the object</param>
        /// <returns>A stream containing the serialized object.</returns>
        public Stream GetTemplateAppObjectStream(string strSwId)
        {
            Stream ret;

            // TryGetValue leaves ret null on a miss, which triggers the build below.
            m_oDictAppObjectStreams.TryGetValue(strSwId, out ret);

            if (ret == null)
            {
                var objectInfo = new AppObjectInfo(strSwId);

                //Creates appropiate objectFactory according to object database type.
                var objFactory = pGetFactory(objectInfo);

                //Builds the app object using base object factory.
                var templateObject = (AppObject)objFactory.CreateObject(objectInfo);

                // The type is reset to template before flags are OR-ed in, e.g. a device-dependent
                // hardware object ends up AOT_Template | DeviceDependent | HwObject.
                templateObject.AppObjectType = eAppObjectType.AOT_Template ;

                if (objectInfo.IsDevDependentObject)
                    templateObject.AppObjectType |= eAppObjectType.DeviceDependent;

                if (objectInfo.IsHwObject)
                    templateObject.AppObjectType |= eAppObjectType.HwObject;

                //Now is time to set ContainerObject property of every items in the object,it would be needed on every type object
                if (templateObject.Inputs != null)
                {
                    // Items are linked to their object before Serialize runs, so the cached stream
                    // is taken from the fully linked object.
                    foreach (ObjectItem inItem in templateObject.Inputs)
                    {
                        inItem.SetContainerObject(templateObject);
                    }
                }

                if (templateObject.Outputs != null)
                {
                    foreach (ObjectItem outItem in templateObject.Outputs)
                    {
                        outItem.SetContainerObject(templateObject);
                    }
                }
                //As appObject are set as the containerObject for objectItmes, attribute location file can be loaded

                if (templateObject.Attributes != null)
                {
                    foreach (ObjectItem attItem in templateObject.Attributes)
                    {
                        attItem.SetContainerObject(templateObject);
                    }
                }

                //Now is time to serialize this myObject
                ret = CloningUtility.Serialize(templateObject);
                
                //Now caching this myObject for next time that it is needed
                m_oDictAppObjectStreams.Add(strSwId, ret);
            }
            // Every later call for this id returns this same Stream instance from the cache.
            return ret;
        }

        /// <summary>
        /// get the factory without interface information.
        /// </summary>
        /// <param name="ObjectCategory"></param>
        /// <returns></returns>
        internal ObjectFactory GetObjectFactory(eObjectCategory ObjectCategory)
        {
            // The indexer throws KeyNotFoundException for an unregistered category; the
            // constructor registers every category.
            var Factory = m_Factories[ObjectCategory];
            return Factory;
        }
        #endregion
        internal enum eObjectCategory
        {
            Native,
            Hardware,
            FailRelHw,
            XtXp,
            Gateway,
            PLC,
            RoomSensor,
            IOMVirtualObject,
            Macro
        }

        /// <summary>
        /// Affects only ids not yet cached; a template already built for an IOM id keeps the
        /// factory chosen at its first request.
        /// </summary>
        internal void SetIsIOMApplication(bool isIOMMetaApplication)
        {
            m_IsIOMApplication = isIOMMetaApplication;
        }

        private ObjectFactory pGetFactory(AppObjectInfo objInfo)
        {
            ObjectFactory objFactory = null;
            eObjectCategory metaObjCategory = eObjectCategory.Native;
            
            // The id is upper-cased before matching, e.g. "o_iom_ai_id" matches O_IOM_AI_ID.
            switch (objInfo.SwId.ToUpper())
            {
                case "O_FAILREL_ID":
                    metaObjCategory = eObjectCategory.FailRelHw;
                    break;
                case "O_GATEWAY_ID":
                    metaObjCategory = eObjectCategory.Gateway;
                    break;
                case "O_MACRO":
                    metaObjCategory = eObjectCategory.Macro;
                    break;
                case "O_PLC_ID":
                    metaObjCategory = eObjectCategory.PLC;
                    break;
                case "O_NRMSENS_ID":
                    metaObjCategory = eObjectCategory.RoomSensor;
                    break;
                case "O_XT9100_ID":
                    metaObjCategory = eObjectCategory.XtXp;
                    break;
                case "O_IOM_AI_ID":
                case "O_IOM_AO_ID":
                case "O_IOM_DI_ID":
                case "O_IOM_DO_ID":
                case "O_INPCNTX_ID":
                    // Example: O_IOM_DI_ID uses the Hardware factory in an IOM application and
                    // IOMVirtualObjectFactory in any other.
                    if (m_IsIOMApplication)
                    {
                        metaObjCategory = eObjectCategory.Hardware;
                    }
                    else
                    {
                        //On conventionan application we don't want IOM Hardware objecst but its virtual representation
                        metaObjCategory = eObjectCategory.IOMVirtualObject;
                    }
                    break;
                default:
                    // Any other id goes to the Hardware factory when the object info marks it as
                    // hardware; otherwise it stays Native.
                    if (objInfo.IsHwObject)
                    {
                        metaObjCategory = eObjectCategory.Hardware;
                    }
                    break;
            }
            //It gets the base factory from this pool
            m_Factories.TryGetValue(metaObjCategory, out objFactory);
            // Since every category is registered, objFactory is not null here.
            return objFactory;
        }
    }
}
