using System.Xml;
using System.Xml.Schema;   
using System.Xml.Serialization;

namespace JALBERIO.CommPro.Compatibility 
{

    /// <remarks/>
    [System.Serializable]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute("FX_Platform", Namespace="", IsNullable=false)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FXCompatibilityData {
        
        private ProductFamily[] productFamiliesField;

        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute("ProductFamilies", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("ProductFamily", typeof(ProductFamily), Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public ProductFamily[] ProductFamilies
        {
            get { return productFamiliesField; }
            set { productFamiliesField = value; }
        }
    }


    /// <remarks/>
    [System.Serializable]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ProductFamily {
        
        private ProgrammableModel[] programmableModelsField;
        
        private string nameField;

        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute("ProgrammableModels", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("ProgrammableModel", typeof(ProgrammableModel), Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public ProgrammableModel[] ProgrammableModels
        {
            get { return programmableModelsField; }
            set { programmableModelsField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Name
        {
            get { return nameField; }
            set { nameField = value; }
        }
    }


    /// <remarks/>
    [System.Serializable]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ProgrammableModel {
        
        private ProgrammableFwVersion[] programmableFwVersionsField;
        
        private string nameField;
        
        private string familyIdField;

        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute("ProgrammableFwVersions", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("ProgrammableFwVersion", typeof(ProgrammableFwVersion), Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public ProgrammableFwVersion[] ProgrammableFwVersions
        {
            get { return programmableFwVersionsField; }
            set { programmableFwVersionsField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Name
        {
            get { return nameField; }
            set { nameField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string FamilyId
        {
            get { return familyIdField; }
            set { familyIdField = value; }
        }
    }


    /// <remarks/>
    [System.Serializable]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class ProgrammableFwVersion {
        
        private FwRevision[] fwRevisionsField;
        
        private string idField;

        /// <remarks/>
        [System.Xml.Serialization.XmlArrayAttribute("FwRevisions", Form=System.Xml.Schema.XmlSchemaForm.Unqualified)]
        [System.Xml.Serialization.XmlArrayItemAttribute("FwRevision", typeof(FwRevision), Form=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable=false)]
        public FwRevision[] FwRevisions
        {
            get { return fwRevisionsField; }
            set { fwRevisionsField = value; }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Id
        {
            get { return idField; }
            set { idField = value; }
        }
    }


    /// <remarks/>
    [System.Serializable]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class FwRevision {
        
        private string idField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string Id
        {
            get { return idField; }
            set { idField = value; }
        }
    }

}
