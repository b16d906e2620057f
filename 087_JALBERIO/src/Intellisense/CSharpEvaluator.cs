/*
 * Turns condition expressions into a small C# class whose Eval method the base evaluator compiles,
 * so compile errors reveal bad syntax. Both source builders emit the same header. Both declare
 * every variable as an int set to 0 through GenerateVariableList, so any listed variable name
 * compiles whatever its real values are. The single form returns the expression; the array form
 * assigns each expression to one element of a bool array.
 */
using System.Collections.Generic;
using System.Text;
using Microsoft.CSharp;


namespace Intellisense
{
  public class CSharpEvaluator:SyntaxEvaluator
    {
        


        protected override System.CodeDom.Compiler.CodeDomProvider CreateProdiver()
        {
            // Called from the base class constructor, before any constructor body of this class
            // runs.
            return new CSharpCodeProvider();
        }
        protected override string GenerateSource(string[] expressions, List<Variable> variables)
        {

            int cnt=expressions.Length;

            StringBuilder code = new StringBuilder();

            code.Append("using System;\n");
            code.Append("class JALBERIOConditionEval\n");
            code.Append("{\n");
            code.Append("  public bool Eval()\n");
            code.Append("   {\n");
            code.Append("      bool[] __CND__EX = new bool[" + cnt + "];\n ");
            code.Append(GenerateVariableList(variables));
            for (int i = 0; i < cnt; i++)
            {
                // Each expression gets its own source line of the form __CND__EX[i] = expr;, so a
                // compiler error line points at a single expression, and each expression must
                // compile to something assignable to bool.
                code.Append("      __CND__EX[" + i + "] = " + expressions[i] + ";\n");
            }
            code.Append("  return true;");
            code.Append("  }\n");
            code.Append("}\n");

            return code.ToString();


          
        }

        protected override string GenerateSource(string expression, List<Variable> variables)
        {
            StringBuilder code = new StringBuilder();

            code.Append("using System;\n");
            code.Append("class JALBERIOConditionEval\n");
            code.Append("{\n");
            code.Append("  public bool Eval()\n");
            code.Append("   {\n");
          

            code.Append(GenerateVariableList(variables));
            code.Append("     return " + expression + ";\n");
            code.Append("  }\n");
            code.Append("}\n");

            return code.ToString();
        }

        protected override StringBuilder GenerateVariableList(List<Variable> variables)
        {
            StringBuilder builder = new StringBuilder();
            foreach (Variable c in variables)
            {
                builder.Append("   int ");
                // Escaping through the provider keeps a name that is a C# keyword a valid
                // identifier, e.g. class becomes @class.
                builder.Append(m_Provider.CreateEscapedIdentifier(c.Name));
                builder.Append(" = 0;\n");
            }
            return builder;
        }
    }
}
