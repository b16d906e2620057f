/*
 * Holds an object's interface: a list of inputs, a list of outputs and an attribute collection.
 * Items can be placed directly, or added one at a time and routed by their direction. The default
 * constructor starts all three empty, while the other constructor takes existing lists as they
 * are.
 */
using System;
using JALBERIO.Common.Items;
using JALBERIO.FX.Objects.Items;

namespace JALBERIO.FX.Objects
{
    [Serializable]
    public class ObjectProfile
    {
        private ObjectItemList<IInput> moInputs;
        private ObjectItemList<IOutput> moOutputs;
        private Attributes moAttributes;
        
        public ObjectProfile()
        {
            this.moInputs = new ObjectItemList<IInput>();
            this.moOutputs = new ObjectItemList<IOutput>();
            this.moAttributes = new Attributes();
        }

        public ObjectProfile(ObjectItemList<IInput> oInps, ObjectItemList<IOutput> oOuts, Attributes oAtts)
        {
            this.moInputs = oInps;
            this.moOutputs = oOuts;
            this.moAttributes = oAtts;
        }

        public ObjectItemList<IInput> Inputs
        {
            get{ return(this.moInputs); }
        }

        public ObjectItemList<IOutput> Outputs
        {
            get{ return(this.moOutputs); }
        }

        public Attributes Attributes
        {
            get{ return(this.moAttributes); }
        }

        /// <summary>
        /// Routes the item by direction: Input goes to inputs, Output to outputs, and Undefined to
        /// attributes. Any other direction throws. The item must implement the interface that
        /// matches its direction, or the cast throws.
        /// </summary>
        public void Add(Items.ObjectItem oObjNode)
        {
            if (oObjNode.Direction == eDirection.Input)
            {
                IInput oInput = (IInput)oObjNode;
                this.moInputs.Add(oInput);
            }
            else if (oObjNode.Direction == eDirection.Output)
            {
                IOutput oOuput = (IOutput)oObjNode;
                this.moOutputs.Add(oOuput);
            }
            else if (oObjNode.Direction == eDirection.Undefined)
            {
                IAttribute oAttr = (IAttribute)oObjNode;
                this.moAttributes.Add(oAttr);
            }
            else
                throw new Exception("ObjectProfile_Add: Input not valid");
        }

    }
}
