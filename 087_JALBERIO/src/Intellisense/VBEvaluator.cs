/*
 * Builds Visual Basic source text that wraps condition expressions in a class with a parameterless
 * Boolean Eval function, so that the base evaluator can compile it with the VB CodeDom provider
 * created here. Both source generators write the same class header and then one Integer local per
 * variable, using GenerateVariableList. After that, one emits an assignment into an array for each
 * expression and the other returns a single expression. Variable names are escaped through the
 * base class's m_Provider field.
 */
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Text;
using Microsoft.VisualBasic;

namespace Intellisense
{
    public class VBEvaluator : SyntaxEvaluator
    {
         protected override CodeDomProvider CreateProdiver()
        {
            return new VBCodeProvider();
        }

         /// <summary>
         /// In VB, Dim X(n) sets the upper bound to n, so n+1 elements exist; with 3 expressions
         /// the array is declared (3) and assignments use indexes 0 to 2. The final Return 0
         /// converts to False, so the function's result never depends on the expressions.
         /// </summary>
         protected override string GenerateSource(string[] expressions, List<Variable> variables)
         {
             int expCount = expressions.Length;
             StringBuilder codeSnippet = new StringBuilder();
             codeSnippet.Append("Imports System\n");
             codeSnippet.Append("  Public Class JALBERIOConditionEval\n");
             codeSnippet.Append("   Public Function Eval() As Boolean\n");
             codeSnippet.Append("       Dim __CND__EX(" + expCount + ")  As Boolean\n ");

             codeSnippet.Append(GenerateVariableList(variables));

             for (int i = 0; i < expCount; i++)
             {
                 // VB ends a statement at a line break, so CRLF pairs are turned into spaces to
                 // keep a multi-line expression inside its single assignment statement.
                 codeSnippet.Append("      __CND__EX(" + i + ") = " + expressions[i].Replace("\r\n", " ") + "\n");
             }

             codeSnippet.Append("     Return 0\n");
             codeSnippet.Append("   End Function\n");
             codeSnippet.Append("  End Class\n");

             return codeSnippet.ToString();
         }

         protected override string GenerateSource(string expression, List<Variable> variables)
         {
             StringBuilder codeSnippet = new StringBuilder();
             codeSnippet.Append("Imports System\n");
             codeSnippet.Append("  Public Class JALBERIOConditionEval\n");
             codeSnippet.Append("   Public Function Eval() As Boolean\n");

             codeSnippet.Append(GenerateVariableList(variables));

             codeSnippet.Append("      Return " + expression.Replace("\r\n", " ") + "\n");

             codeSnippet.Append("   End Function\n");
             codeSnippet.Append("  End Class\n");

             return codeSnippet.ToString();
         }

         /// <summary>
         /// Each variable is declared As Integer, whatever its values are, and its name is escaped
         /// so that a VB keyword used as a name still compiles.
         /// </summary>
         protected override StringBuilder GenerateVariableList(List<Variable> variables)
         {
             StringBuilder codeSnippet = new StringBuilder();
             string varName;

             foreach (Variable var in variables)
             {
                 varName = m_Provider.CreateEscapedIdentifier(var.Name);
                 codeSnippet.Append("      Dim " + varName + " As Integer\n");
             }

             return codeSnippet;
         }


    }


}
