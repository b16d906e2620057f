/*
 * Checks expression syntax by compiling generated source in memory and returning the compiler
 * errors. A subclass supplies the CodeDomProvider and the source layout. EvaluateSyntax asks the
 * subclass for the source, keeps that text as the last source, compiles it against system.dll and
 * returns Results.Errors, which is empty when the source compiles. GetLastCopiledLine reads a line
 * back from that kept source, so it reflects only the most recent EvaluateSyntax call.
 */
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Intellisense
{
    public abstract class SyntaxEvaluator
    {
        protected CodeDomProvider m_Provider = null;
        private CompilerParameters m_Params;
        private string m_lastSource;

        public SyntaxEvaluator()
        {
            m_Params = new CompilerParameters();
            m_Params.GenerateInMemory = true;
            m_Params.GenerateExecutable = false;
            m_Params.ReferencedAssemblies.Add("system.dll");
            // This virtual call runs the override before any subclass constructor body, so the
            // override must not rely on state set there.
            m_Provider=CreateProdiver();
        }

        public CompilerErrorCollection EvaluateSyntax(string[] expressions,
                                     List<Variable> variables)
        {
    

            string Source = GenerateSource(expressions, variables);
            // Kept so that line numbers in this compilation's errors can be looked up through
            // GetLastCopiledLine.
            m_lastSource = Source;
            CompilerResults Results =
               m_Provider.CompileAssemblyFromSource(m_Params, Source);

      
            return(Results.Errors);
        }

        public CompilerErrorCollection EvaluateSyntax(string expression,
                             List<Variable> variables)
        {
            string Source = GenerateSource(expression, variables);
            m_lastSource = Source;
            CompilerResults Results =
               m_Provider.CompileAssemblyFromSource(m_Params, Source);

            return (Results.Errors);
        }

        protected abstract CodeDomProvider CreateProdiver();
       
        protected abstract string GenerateSource(string expression,
                                         List<Variable> variables);

        protected abstract string GenerateSource(string[] expressions,
                                         List<Variable> variables);

        protected abstract StringBuilder GenerateVariableList(List<Variable> variables);

        public string GetLastCopiledLine(int line)
        {
            // The line number is 1-based. If it is below 1 or past the last line, the loop runs to
            // the end and returns null. m_lastSource stays null until an EvaluateSyntax call has
            // run.
            TextReader tr = new StringReader(m_lastSource);
           

            string lin = "";
            int idx = 0;
            while ((lin=tr.ReadLine())!=null)
            {
                idx++;
                if (idx == line)
                    break;
            }

            tr.Close();
            return lin;
        }


        public string GetCompilableSource(string expression,
                                          List<Variable> variables)
        {
            // Builds the same source as the single-expression EvaluateSyntax, but without
            // compiling it or replacing the kept last source.
            return this.GenerateSource(expression, variables);

        }
    }
}
