/*
 * Holds the condition container and network profile the editor works on, and checks all conditions
 * for errors. Init must run before AddCondition, RemoveCondition or either property, or those
 * throw ApplicationException. CompileAllConditions converts each condition's expression and
 * collects enum-typed network items as variables. It then passes both to the VB syntax evaluator
 * and pairs each compiler error with the generated source line it points at.
 * GetConditionAreaStream saves the container as an XML string through ConditionAreaBuilder.
 */
using System;
using JALBERIO.Common.Conditions;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using System.Xml;
using JALBERIO.FX.Application.Data;
using System.CodeDom.Compiler;

namespace JALBERIO.FX.UI.ConditionsEditor
{
    public class ConditionsManager
    {
        #region Struct EvaluationError

        /// <summary>
        /// One compiler error, together with the text of the generated source line that the error's
        /// line number refers to.
        /// </summary>
        public struct EvaluationError
        {
            public CompilerError Error;
            public string Line;
        }

        #endregion
        #region Fields
        private IConditionContainer _conditionArea;
        private JALBERIO.Common.Network.INetworkProfile _networkProfile;
        /// <summary>
        /// Set only by Init; the guarded members check it before touching the container or profile.
        /// </summary>
        private bool _inizialized = false;
        #endregion

        #region Public Methods

        public ConditionsManager()
        {
        }

        public void Init(IConditionContainer conditionArea, JALBERIO.Common.Network.INetworkProfile networkProfile)
        {
            _conditionArea = conditionArea;
            _networkProfile = networkProfile;
            _inizialized = true;
        }

        public void AddCondition(ICondition c)
        {
            if (_inizialized == false)
                throw new ApplicationException("Manager not inizialized");

            // Adding a condition that is already in the container does nothing, so repeated adds
            // are harmless.
            if (!_conditionArea.Conditions.Contains(c))
                _conditionArea.Conditions.Add(c);
        }

        public void RemoveCondition(ICondition c)
        {
            if (_inizialized == false)
                throw new ApplicationException("Manager not inizialized");

            _conditionArea.Conditions.Remove(c);
        }
        #endregion

        #region Properties
        public IConditionContainer conditionArea
        {
            get
            {
                if (_inizialized == false)
                    throw new ApplicationException("Manager not inizialized");
                return _conditionArea;
            }
        }

        public JALBERIO.Common.Network.INetworkProfile NetworkProfile
        {
            get
            {
                if (_inizialized == false)
                    throw new ApplicationException("Manager not inizialized");
                return _networkProfile;
            }
        }


        #endregion
        /// <summary>
        /// Reads _conditionArea without the initialization check, so calling it before Init passes
        /// a null container to the builder.
        /// </summary>
        public string GetConditionAreaStream()
        {
            string s = string.Empty;
            IConditionAreaBuilder builder = new ConditionAreaBuilder();
            XmlElement node = builder.Save(_conditionArea);
            s = node.OuterXml;
            return s;
        }

        /// <summary>
        /// Returns null, not an empty list, when compilation reports no errors, so callers must
        /// check for both null and an empty count.
        /// </summary>
        public List<EvaluationError> CompileAllConditions()
        {
            IList<ICondition> errorConds = new List<ICondition>();
            List<EvaluationError> errorPointers = null;
            IConditionEvaluator conditionEvaluator = new ConditionFactory().CreateEvaluator();

            // Both arrays are indexed in the container's enumeration order, so the i-th expression
            // belongs to the i-th condition.
            string[] expArray = new string[_conditionArea.Conditions.Count];
            string[] expNames = new string[_conditionArea.Conditions.Count];
            int i = 0;
            foreach (ICondition cond in _conditionArea.Conditions)
            {
                expNames[i] = cond.Name;
                expArray[i++] = ((IConditionEvaluator)conditionEvaluator).ConvertExpression(cond.Expression, (List<INetworkItem>)cond.Variables);
            }

            Intellisense.VBEvaluator evaluator = new Intellisense.VBEvaluator();
            List<Intellisense.Variable> variables = new List<Intellisense.Variable>();
            foreach (INetworkItem item in _networkProfile.NetworkItems)
            {
                // Only permanent, non-field items whose base Type is an enum become variables.
                // GetValues then prefers TypeOverride when one is set.
                if (item.IsPermanent &&
                    !item.IsFieldItem &&
                    (item.Type as JALBERIO.Common.Types.IEnumType) != null)
                {
                    variables.Add(new Intellisense.Variable(item.Name, GetValues(item)));
                }
            }
            CompilerErrorCollection errors = evaluator.EvaluateSyntax(expArray, variables);

            if ((errors != null) && (errors.Count > 0))
            {
                errorPointers = new List<EvaluationError>();
                EvaluationError ptr;
                foreach (CompilerError err in errors)
                {
                    ptr = new EvaluationError();
                    ptr.Error = err;
                    // The compiler's line number is mapped back to the text of that line in the
                    // most recently compiled source.
                    ptr.Line = evaluator.GetLastCopiledLine(err.Line);
                    errorPointers.Add(ptr);
                }
            }

            return errorPointers;
        }
        #region Static Methods
        /// <summary>
        /// Lists an item's enum state values as strings, in state order; a set TypeOverride
        /// replaces the item's Type. Returns null when the chosen type is not an enum.
        /// </summary>
        public static string[] GetValues(JALBERIO.Common.Items.INetworkItem var)
        {
            string[] valarray = null;
            JALBERIO.Common.Types.IType t = var.Type;
            if (var.TypeOverride != null)
            {
                t = var.TypeOverride;
            }

            JALBERIO.Common.Types.IEnumType enumType = t as JALBERIO.Common.Types.IEnumType;
            if (enumType != null)
            {
                valarray = new string[enumType.States.Count];
                for (int i = 0; i < enumType.States.Count; ++i)
                {
                    valarray[i] = enumType.States[i].Value.ToString();
                }
            }
            return valarray;
        }  
        #endregion
    }
}
