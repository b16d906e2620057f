/*
 * Builds BACnet object instances from a numeric object type. The singleton first scans the
 * executing assembly's exported non-interface types in the objects namespace and creates one
 * template of each, passing each constructor an argument generated for its base type. It then maps
 * each template's converted object type to its class. MakeObject looks up that class and builds a
 * fresh instance the same way. It sets every property except ObjectType to "-" and applies the
 * default poll rate and a counter of 1.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Reflection;

using JALBERIO.Utilities.DesignByContract;

using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker
{
    internal class ObjectMaker
    {
        const string FX_CLASSES_NAMESPACE = "JALBERIO.FXCommProBacNet.Engine.ObjectModel.Objects";
        private System.Collections.Hashtable _table;
        private CoreGenerator _generator;
        private List< BACnetObject > _objectList;
        static private ObjectMaker _instance;
        private int _defaultPollRate = 10;

        protected ObjectMaker()
        {
            _objectList = new List< BACnetObject >();
		    _table		= new Hashtable();
            _generator = new CoreGenerator();
		    // Templates must exist before the table is built, because _BuildTable reads the
		    // template list.
		    _BuildTemplates( _generator );
		    _BuildTable();
	    }

        public static ObjectMaker Instance()
        {
            if (_instance == null)
                _instance = new ObjectMaker();
            return _instance;
        }

        public bool IsObjectSupported( eBACnetObjectTypes objType )
        {
            // Keys are the enum cast to int, matching how _BuildTable stores them.
            return _table.ContainsKey( ( int )objType );
        }

        public ICommProObject MakeObject( eBACnetObjectTypes objType )
        {
            Check.Require( IsObjectSupported( objType ) );
            Type objClass = ( Type )_table[ ( int )objType ];
            // A new instance is made for each call; templates only supply the type mapping.
            ICommProObject rc = ( ICommProObject )Activator.CreateInstance( objClass, new object[] { _generator.Generate( objClass.BaseType ) } );
            Check.Ensure( rc != null );
		    _setDefaultInvalidCommissioningValue( rc );
			// Reads the current DefaultPollRate, so changing it affects only objects made
			// afterwards.
			rc.PollingRate = _defaultPollRate;
		    rc.Counter = 1;
            return rc;
        }

        public int DefaultPollRate
        {
            get
            {
                return _defaultPollRate;
            }
            set
            {
                _defaultPollRate = value;
            }
        }

	    private void _BuildTable()
	    {
		    eBACnetObjectTypes type;
		    foreach( BACnetObject obj in _objectList )
		    {
                type = CommProConverter.ToBACnetObjectType( obj.ObjectType.Value );
			    // Hashtable.Add throws ArgumentException on a duplicate key, so two classes
			    // reporting the same object type stop construction.
			    _table.Add( ( int )type, obj.GetType() );
            }
        }

        private void _BuildTemplates(CoreGenerator generator)
        {
            Type[] types = Assembly.GetExecutingAssembly().GetExportedTypes();
            foreach( Type type in types )
            {
                if( type.Namespace == FX_CLASSES_NAMESPACE && !type.IsInterface)
                    _objectList.Add((BACnetObject)Activator.CreateInstance(type, new object[] { generator.Generate(type.BaseType) }));
            }
        }

        /// <summary>
        /// Unlike the overload above, this takes the namespace as an argument and does not skip
        /// interfaces.
        /// </summary>
        private void _BuildTemplates( CoreGenerator generator, string Namespace )
        {
            Type[] types = Assembly.GetExecutingAssembly().GetExportedTypes();
            foreach (Type type in types)
            {
                if (type.Namespace == Namespace)
                    _objectList.Add((BACnetObject)Activator.CreateInstance(type, new object[] { generator.Generate(type.BaseType) }));
            }
        }

        private void _setDefaultInvalidCommissioningValue( ICommProObject obj )
        {
            foreach( BACnetProperty prop in obj.Properties )
            {
                // ObjectType keeps its value, so the object's type stays readable while other
                // properties show as uncommissioned.
                if( prop.BACnetPropertyIdentifier != ( int )eBACnetPropertyIdentifier.ObjectType )
                    prop.Value = "-";
            }
        }
    }
}
