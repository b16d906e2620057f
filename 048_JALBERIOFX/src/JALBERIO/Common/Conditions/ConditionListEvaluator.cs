/*
 * Compiles all conditions of one container into a single class whose Eval(int index) chooses a
 * condition by its position in the container, so it can be evaluated repeatedly without
 * recompiling. Each permanent item with an enum value becomes an int local holding the state value
 * read at construction time. Expressions are converted from key tokens to item names and then to
 * C#, so they must refer to those locals by name.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using System;
using System.CodeDom.Compiler;
using System.Reflection;
using System.Text;

namespace JALBERIO.Common.Conditions
{
    internal class ConditionListEvaluator : ConditionEvaluator, IConditionListEvaluator
    {
        /// <summary>
        /// Holds the compiled evaluator; it stays null if CreateInstance returns nothing.
        /// </summary>
        Object m_EvaluatorInstance;
        IConditionContainer m_ConditionContainer;

        /// <summary>
        /// Builds and compiles the source once. A container with conditions ["%P1% = 2"] and an
        /// item keyed P1, named Mode and in state 2 gives "int Mode = 2;" and "case 0:
        /// retValue=Mode==2; break;".
        /// </summary>
        public ConditionListEvaluator(IConditionContainer oConditionContainer, IReadOnlyList<INetworkItem> permanentItems)
        {
            m_ConditionContainer = oConditionContainer;
            String CSharpMethod = "using System;\n";
            CSharpMethod += "class JALBERIOConditionEval\n";
            CSharpMethod += "{\n";
            CSharpMethod += "public bool Eval(int index)\n";
            CSharpMethod += "{\n";
            CSharpMethod += " bool retValue=false;\n";
            // The values are fixed into the source here, so later state changes of the items are
            // not seen by EvaluateCondition.
            CSharpMethod += this.pAddVariables( permanentItems );
            CSharpMethod += "  switch(index)\n";
            CSharpMethod += "   {\n";
            CSharpMethod += this.pAddExpressions();
            CSharpMethod += "     default:\n\t\t\t\tbreak;\n";
            CSharpMethod += "   }\n";
            CSharpMethod += " return retValue;\n";
            CSharpMethod += "}\n";
            CSharpMethod += "}";
            CompilerResults oResult = mProvider.CompileAssemblyFromSource(mParams, CSharpMethod);
            if (!oResult.Errors.HasErrors)
            {
                m_EvaluatorInstance = oResult.CompiledAssembly.CreateInstance("JALBERIOConditionEval");

            }
            else 
            { 
                // Any compile error makes the whole evaluator unusable, since every condition is
                // compiled together.
                throw new System.InvalidOperationException("Syntax error in template conditions. Please check!"); 
            }
        }

        /// <summary>
        /// Items whose value is not an IEnumValue get no declaration, so a condition using them
        /// fails to compile.
        /// </summary>
        private String pAddVariables( IReadOnlyList<INetworkItem> permanentItems )
        {
            StringBuilder sb = new StringBuilder();
            foreach (INetworkItem item in permanentItems)
            {
                if (item.Value is IEnumValue)
                {
                    sb.Append("   int " + item.Name + " = " + (item.Value as IEnumValue).ToState().Value + ";\n");
                }
            }
            return sb.ToString();
        }

        private String pAddVariables()
        {
            StringBuilder sb = new StringBuilder();
            ObservableSet<INetworkItem> allConditionVariables = new ObservableSet<INetworkItem>();
            foreach (ICondition cond in m_ConditionContainer.Conditions)
            {
                foreach (INetworkItem item in cond.Variables)
                {
                    allConditionVariables.Add( item );
                }
            }
            foreach( INetworkItem variable in allConditionVariables )
            {            
                sb.Append("   int " + variable.Name + " = " + ( variable.Value as IEnumValue ).ToState().Value + ";\n");                
            }
            return sb.ToString();
        }

        private String pAddExpressions()
        {
            int i = 0;
            StringBuilder sb= new StringBuilder();
            foreach (ICondition cond in m_ConditionContainer.Conditions)
            {
                // The cast requires cond.Variables to actually be a List<INetworkItem>; any other
                // collection type throws InvalidCastException.
                String expression = ConvertExpression(cond.Expression, (System.Collections.Generic.List<INetworkItem>)cond.Variables);
                String convertedExpression = ConvertToCSharp(expression);
                sb.Append("    case " + i + ":\n        retValue="+convertedExpression+";\n        break;\n");
                i++;
            }
            return sb.ToString();
        }

        /// <summary>
        /// An index with no matching case falls to default and returns false.
        /// </summary>
        public Boolean EvaluateCondition(Int32 index)
        {
            Boolean bRetValue = false;
            if (m_EvaluatorInstance != null)
            {                
                MethodInfo oMethod = m_EvaluatorInstance.GetType().GetMethod("Eval");
                bRetValue = (Boolean)oMethod.Invoke(m_EvaluatorInstance, new Object[]{ index });                
            }
            return bRetValue;
        }
    }
}
