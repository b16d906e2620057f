/*
 * Checks and evaluates condition expressions by rewriting them into C# and compiling that code at
 * run time with CSharpCodeProvider. Stored expressions refer to network items through %key%
 * tokens. ConvertExpression swaps the tokens for item names, and ConvertToCSharp turns the word
 * operators into C# ones. Validate then compiles the result with every name declared as a zero
 * double, to check the syntax. Evaluate runs that check, substitutes each token with its item's
 * numeric value, compiles a one-line Eval method and calls it through reflection.
 * ConvertNamesToKeys works the other way, replacing item names with key tokens.
 */
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Generics;
using System;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.IO;
using Microsoft.CSharp;
using System.Text;
using System.Text.RegularExpressions;

namespace JALBERIO.Common.Conditions
{
    /// <summary>
    /// The provider and compiler parameters are created once per instance and reused by every
    /// compilation, including those made by the subclass.
    /// </summary>
    internal class ConditionEvaluator : IConditionEvaluator
    {
        protected CodeDomProvider mProvider;

        protected CompilerParameters mParams;

        /// <summary>
        /// Holds the messages from the latest Validate(string) call: it is cleared at the start of
        /// that call and receives compiler errors only while LogCompilerErrors is set.
        /// </summary>
        protected List<String> mErrorList = new List<string>();

        protected Boolean mLogCompilerErrors;

        /// <summary>
        /// Returns the live list rather than a copy, so its contents change on the next Validate
        /// call.
        /// </summary>
        public List<String> ErrorMessages
        {
            get
            {
                return this.mErrorList;
            }
        }

        public Boolean LogCompilerErrors
        {
            get
            {
                return this.mLogCompilerErrors;
            }
            set
            {
                this.mLogCompilerErrors = value;
            }
        }

        public ConditionEvaluator()
        {
            mProvider = new CSharpCodeProvider();
            // Assemblies are built as in-memory libraries, and System.dll is the only reference
            // added, so generated code can use only types reachable through it.
            mParams = new CompilerParameters();
            mParams.GenerateInMemory = true;
            mParams.GenerateExecutable = false;
            mParams.ReferencedAssemblies.Add("System.dll");
        }

        /// <summary>
        /// Checks syntax without real values, by compiling the expression with each extracted name
        /// declared as a double set to 0. For example, "Temp &gt; 3 And Mode = 2" becomes "double
        /// __Temp=0,__Mode=0;" followed by "return __Temp &gt; 3&amp;&amp; __Mode==2;".
        /// </summary>
        public virtual Boolean Validate(String expression)
        {
            mErrorList.Clear();
            // Only the parity of the count is tested: round parens are counted first, then square
            // ones, and each test returns at its first failure with a single message.
            if (!CheckParens(expression, false))
            {
                mErrorList.Add("Number of parens does not match.");
                return false;
            }
            if (!CheckParens(expression, true))
            {
                mErrorList.Add("Number of quad parens does not match.");
                return false;
            }

            List<string> variableNames = ExtractVariableNames(expression);
            // Passing false makes EscapeSource prefix every extracted name with "__", matching the
            // declarations that SignaledMethod writes.
            string modified = ConvertToCSharp(expression, variableNames, false);
            
            String CSharpMethod = "using System;";
            CSharpMethod += "class JALBERIOConditionEval";
            CSharpMethod += "{";
            CSharpMethod += "public bool Eval()";
            CSharpMethod += "{";
            CSharpMethod += SignaledMethod(modified, variableNames);
            CSharpMethod += "}";
            CSharpMethod += "}";

            CompilerResults oResult = mProvider.CompileAssemblyFromSource(mParams, CSharpMethod);
            
            // Compiler errors are copied into the list only when logging is on; the result below
            // depends on the error count either way.
            if (oResult.Errors.Count > 0 && LogCompilerErrors)
            {
                foreach (CompilerError oCompilerError in oResult.Errors)
                {
                    mErrorList.Add(oCompilerError.ErrorText);
                }
            }
            return (oResult.Errors.Count == 0);
        }

        /// <summary>
        /// Condition expressions are stored with %key% tokens, so these are first turned back into
        /// item names using the condition's own variables. Any exception from conversion or
        /// compilation yields false instead of propagating.
        /// </summary>
        public virtual Boolean Validate(ICondition cond)
        {
            Boolean bRetValue = false;
            try
            {
                String sConvertedExpression = ConvertExpression(cond.Expression, new List<INetworkItem>(cond.Variables));
                bRetValue = this.Validate(sConvertedExpression);
            }
            catch (Exception )
            {
                bRetValue = false;
            }
            return bRetValue;
        }

        /// <summary>
        /// Compiles twice: once in Validate with dummy values, and once with the real values
        /// substituted. A validation failure throws a syntax-error exception, while a failure while
        /// running the compiled code is wrapped with the condition name.
        /// </summary>
        public virtual Boolean Evaluate(ICondition cond)
        {
            Boolean bRetValue = false;
            if (Validate(cond))
            {                
                String expressionWithoutKeys = this._convertKeysToValues(cond);
                // No escaping is requested, since numbers now stand where the key tokens were.
                String expression = this.ConvertToCSharp(expressionWithoutKeys);
                
                try
                {
                    bRetValue = this.compileAndExecuteEvalMethod(expression);
                }
                catch (Exception e)
                {
                    throw new InvalidConditionExpressionException("Error Evaluating condition " + cond.Name, e );
                }
            }
            else
            {
                throw new InvalidConditionExpressionException("Syntax error evaluating condition " + cond.Name );
            }
            return bRetValue;
        }
       
        /// <summary>
        /// Wraps the expression in "return ...;" inside Eval and invokes it by reflection. The
        /// result stays false when compilation fails, in which case the errors go to the console,
        /// or when the instance cannot be created.
        /// </summary>
        private Boolean compileAndExecuteEvalMethod(String expression)
        {
            Boolean bRetValue = false;

            String CSharpMethod = "using System;";
            CSharpMethod += "class JALBERIOConditionEval";
            CSharpMethod += "{";
            CSharpMethod += "public bool Eval()";
            CSharpMethod += "{";
            CSharpMethod += " return " + expression;
            CSharpMethod += ";}";
            CSharpMethod += "}";
                       
            CompilerResults oResult = mProvider.CompileAssemblyFromSource(mParams, CSharpMethod);            
            if (oResult.Errors.Count == 0 )
            {
                Object oIf = null;
                oIf = oResult.CompiledAssembly.CreateInstance("JALBERIOConditionEval");
                if (oIf != null)
                {
                    MethodInfo oMethod = oIf.GetType().GetMethod("Eval");
                    bRetValue = (Boolean)oMethod.Invoke(oIf, null);
                }

            }
            else
            {
                foreach (CompilerError oError in oResult.Errors)
                {
                    Console.WriteLine(oError.ErrorText);
                }
            }
            return bRetValue;
        }

        /// <summary>
        /// Replaces each whole-word occurrence of every name with "%key%", looking the key up among
        /// the network items. A name with no item, or whose key is null or empty, throws
        /// InvalidConditionExpressionException.
        /// </summary>
        public String ConvertNamesToKeys(String source,
                                         List<String> variables,
                                         List<INetworkItem> networkItems)
        {
            StringBuilder srcStringBuilder = new StringBuilder(source);
            String sKeyVariable = $"";
            foreach (String variable in variables)
            {
                StringBuilder tempStringBuilder = new StringBuilder(srcStringBuilder.ToString());
                sKeyVariable += $"%";
                String sKey = this._getKeyFromName(variable, networkItems);
                if (String.IsNullOrEmpty(sKey))
                {
                    throw new InvalidConditionExpressionException(String.Format("Variable {0} doesn't exist", variable));
                }
                sKeyVariable += sKey;
                sKeyVariable += "%";
                MatchCollection mc = null;
                int index = 0;
                // Each pass rescans the text and replaces the first remaining occurrence. It
                // repeats while the previous scan found more than one. For "a > 1 And a < 2", the
                // first scan finds 2 matches and the second finds 1, after which the loop stops.
                do
                {
                    index = 0;
                    mc = Regex.Matches(tempStringBuilder.ToString(), "\\b" + Regex.Escape(variable) + "\\b");
                    if (mc.Count == 0)
                    {
                        break;
                    }
                    Match match = mc[index++];
                    if (match.Value == variable)  // Make sure this is an exact match
                    {
                        tempStringBuilder.Remove(match.Index, match.Length);
                        tempStringBuilder.Insert(match.Index, sKeyVariable);

                    }

                } while (index < mc.Count);
                srcStringBuilder = tempStringBuilder;
                // Cleared so the next name's token is not appended to this one's.
                sKeyVariable = String.Empty;
            }
            return srcStringBuilder.ToString();
        }

        /// <summary>
        /// Repeatedly replaces the first "%key%" token with its item's name until no token remains.
        /// For example, "%P1% &gt; 3" with an item keyed "P1" and named "Temp" gives "Temp &gt; 3".
        /// </summary>
        public String ConvertExpression(String expressionWithKeys, List<INetworkItem> networkItems)
        {
            // A token is '%', then 'P', then any word characters or backslashes, then '%'.
            string keyVariablePattern = "%P[\\w\\\\]*%";
            StringBuilder srcStringBuilder = new StringBuilder(expressionWithKeys);
            MatchCollection mc = null;
            do
            {
                StringBuilder tempStringBuilder = new StringBuilder(srcStringBuilder.ToString());
                mc = Regex.Matches(tempStringBuilder.ToString(), keyVariablePattern, RegexOptions.CultureInvariant);
                if (mc.Count > 0)
                {
                    Match match = mc[0];
                    // Drops the enclosing '%' characters to get the bare key.
                    String sKey = match.Value.Substring(1, match.Value.Length - 2);
                    String sVariableName = this._getNameFromKey(sKey, networkItems);
                    tempStringBuilder.Remove(match.Index, match.Length);
                    tempStringBuilder.Insert(match.Index, sVariableName);
                }
                srcStringBuilder = tempStringBuilder;
            } while (mc.Count > 0);
            return srcStringBuilder.ToString();
        }

        /// <summary>
        /// Keeps the order of the input names, skips names with no item, and takes the first item
        /// when several share a name.
        /// </summary>
        public IList<INetworkItem> FindNetworkItemsByName(List<String> varNames, List<INetworkItem> networkItems)
        {
            IList<INetworkItem> retVal = new List<INetworkItem>(varNames.Count);
            foreach (String name in varNames)
            {
                INetworkItem networkItem = networkItems.Find(p => p.Name == name);
                if (networkItem != null)
                {
                    retVal.Add(networkItem);
                }
            }
            return retVal;
        }

        public IList<INetworkItem> FindNetworkItemsByKey(List<String> varKeys, List<INetworkItem> networkItems)
        {
            IList<INetworkItem> retVal = new List<INetworkItem>(varKeys.Count);
            foreach (String key in varKeys)
            {
                INetworkItem networkItem = this._findNetworkItemByKey(key, networkItems);
                if (networkItem != null)
                {
                    retVal.Add(networkItem);
                }
            }
            return retVal;
        }

        /// <summary>
        /// First collects each word standing before a comparison operator, and each identifier
        /// starting with a letter or underscore after one, then splits these into single distinct
        /// words. "Temp &gt; 3 And Mode = Auto" yields Temp, Mode and Auto; the 3 is left out
        /// because it follows an operator and starts with a digit.
        /// </summary>
        public List<String> ExtractVariableNames(String source)
        {
            String condRegex = "\\b[\\w]+\\s?[=><]|(?<=[=><]\\s?)[A-Za-z_][\\w]*";
            StringBuilder condToBeEvaluated = new StringBuilder();
            MatchCollection mc = Regex.Matches(source, condRegex, RegexOptions.CultureInvariant);
            foreach (Match m in mc)
            {
                condToBeEvaluated.Append(m.Value + " ");
            }
            string tempBuff = condToBeEvaluated.ToString();
            condRegex = "[\\w]+\\s?";            
            mc = Regex.Matches(tempBuff, condRegex,RegexOptions.CultureInvariant);
            if (mc.Count == 0)
            {
                // Returns null, not an empty list, when nothing matches.
                return null;
            }
           
            {                

                List<String> retVal = new List<String>();
                foreach (Match m in mc)
                {
                    String name = m.Value.Trim();
                    if (!retVal.Contains(name))
                    {
                        retVal.Add(name);
                    }
                }
                return retVal;
            }
        }

        /// <summary>
        /// Collects the distinct keys, without their '%' delimiters, in order of first appearance;
        /// the list is empty when there are no tokens.
        /// </summary>
        public List<String> ExtractVariableKeys(String expressionWithKeys)
        {
            List<String> retVal = new List<String>();
            String condRegex = "%P[\\w\\\\]*%";
            MatchCollection mc = null;
            StringBuilder srcStringBuilder = new StringBuilder(expressionWithKeys);
            mc = Regex.Matches(srcStringBuilder.ToString(), condRegex, RegexOptions.CultureInvariant);
            if (mc.Count > 0)
            {
                foreach (Match match in mc)
                {
                    String key = match.Value.Substring(1, match.Value.Length - 2);
                    if (!retVal.Contains(key))
                    {
                        retVal.Add(key);
                    }
                }               
            }
            return retVal;
        }

        /// <summary>
        /// Returns the key of the first item with this name, or null when none has it.
        /// </summary>
        private String _getKeyFromName(String name, List<INetworkItem> networkItems)
        {
            String retValue = null;
            foreach (INetworkItem networkItem in networkItems)
            {
                if (networkItem.Name == name)
                {
                    retValue = networkItem.Key;
                    break;
                }
            }
            return retValue;
        }

        private String _getNameFromKey(String key, List<INetworkItem> networkItems)
        {
            String retValue = null;
            foreach (INetworkItem networkItem in networkItems)
            {
                if (networkItem.Key == key)
                {
                    retValue = networkItem.Name;
                    break;
                }
            }
            return retValue;
        }

        /// <summary>
        /// The value passes through ToSingle before widening to double, so the text produced
        /// carries float precision: 0.1 does not come back as exactly 0.1.
        /// </summary>
        private Double _getVariableValue(String key, List<INetworkItem> networkItems)
        {
            INetworkItem networkItem = _findNetworkItemByKey(key, networkItems);
            return Convert.ToDouble(networkItem.Value.ToSingle());
        }

        /// <summary>
        /// Substitutes each "%key%" token, first one first, with the numeric value of the item
        /// holding that key among the condition's variables.
        /// </summary>
        protected String _convertKeysToValues(ICondition cond)
        {
            String retValue = String.Empty;
            string keyVariablePattern = "%P[\\w\\\\]*%";
            StringBuilder srcStringBuilder = new StringBuilder(cond.Expression);
            MatchCollection mc = null;
            List<INetworkItem> variables = new List<INetworkItem>(cond.Variables);
            do
            {
                StringBuilder tempStringBuilder = new StringBuilder(srcStringBuilder.ToString());
                mc = Regex.Matches(tempStringBuilder.ToString(), keyVariablePattern, RegexOptions.CultureInvariant);
                if (mc.Count > 0)
                {
                    Match match = mc[0];
                    String key = match.Value.Substring(1, match.Value.Length - 2);
                    Double value = this._getVariableValue(key, variables);
                    tempStringBuilder.Remove(match.Index, match.Length);
                    // The invariant culture keeps '.' as the decimal separator, as C# literals
                    // require; a comma culture would otherwise write 2.5 as "2,5".
                    tempStringBuilder.Insert(match.Index, value.ToString(CultureInfo.InvariantCulture));
                }
                srcStringBuilder = tempStringBuilder;
            } while (mc.Count > 0);
            retValue = srcStringBuilder.ToString();
            return retValue;
        }

        private INetworkItem _findNetworkItemByKey(String key, List<INetworkItem> networkItems)
        {
            return networkItems.Find(p => p.Key == key);            
        }

        private void Write(CodeCompileUnit unit, String fileName)
        {
            String filename = fileName;
            using (IndentedTextWriter oCodeWriter = new IndentedTextWriter(new StreamWriter(filename, false), "\t"))
            {
                try
                {
                    CodeDomProvider oProvider = new CSharpCodeProvider();
                    CodeGeneratorOptions oOptions = new CodeGeneratorOptions();
                    oOptions.BracingStyle = "C";
                    oProvider.GenerateCodeFromCompileUnit(unit, oCodeWriter, oOptions);
                }
                catch
                {
                    throw;
                }
                finally
                {
                    oCodeWriter.Flush();
                    oCodeWriter.Close();
                }
            }

        }

        /// <summary>
        /// Declares every name in one statement, with a "__" prefix and the value 0. For [a, b],
        /// this gives "double __a=0,__b=0;" followed by a newline and "return expr;". An empty list
        /// leaves only the return line.
        /// </summary>
        private String SignaledMethod(String expression, List<string> variables)
        {
            StringBuilder sb = new StringBuilder();
            int i = 0;
            foreach (string v in variables)
            {
                if ( i == 0 )
                {
                    sb.Append("double __" + v + "=0");
                }
                else
                {
                    sb.Append("__" + v + "=0");
                }
                sb.Append(i++ == variables.Count-1 ? ";" : ",");
            }
            sb.Append("\n");
            sb.Append("return " + expression + ";");

            return sb.ToString();
        }

        private void Log(String source)
        {
            StreamWriter oWriter = new StreamWriter("c:\\devuser\\out.txt");
            oWriter.Write(source);
            oWriter.Flush();
            oWriter.Close();
        }

        /// <summary>
        /// Counts the characters of one paren kind and accepts any even count; the order of opening
        /// and closing parens is not examined.
        /// </summary>
        private Boolean CheckParens(String source, Boolean quadParen)
        {
            String strParenRegex = null;
            if (!quadParen)
            {
                strParenRegex = "[()]";
            }
            else
            {
                strParenRegex = "[\\[\\]]";
            }
            MatchCollection specials = Regex.Matches(source, strParenRegex, RegexOptions.CultureInvariant);
            return ((specials.Count % 2) == 0);

        }

        /// <summary>
        /// Prefixes "__" to each whole-word occurrence of every name. The matches are found before
        /// inserting, so each insertion shifts later matches right by 2, which iInsertPoint adds
        /// back.
        /// </summary>
        private String EscapeSource(IList<String> variables, StringBuilder source)
        {
            foreach (String reservedWord in variables)
            {
                String strReservedWordRegex = String.Format("\\b{0}\\b", Regex.Escape(reservedWord));
                MatchCollection specials = Regex.Matches(source.ToString(), strReservedWordRegex, RegexOptions.CultureInvariant);
                int iInsertPoint = 0;
                foreach (Match special in specials)
                {
                    source.Insert(special.Index + iInsertPoint, "__");
                    iInsertPoint += 2;
                }
            }
            return source.ToString();
        }

        /// <summary>
        /// Maps And, Or and Not in their mixed, lower and upper case forms to &amp;&amp;, || and !,
        /// maps &lt;&gt; to !=, and turns a single = into ==.
        /// </summary>
        internal String ConvertToCSharp(String source, IList<String> variables, Boolean allowKeyword)
        {
            StringBuilder srcStringBuilder = new StringBuilder(source);
            // Each word operator must be preceded by a space, which the replacement consumes: "a
            // And b" becomes "a&& b", while an "And" at the very start is left unchanged.
            String[] subtitutionStrings = { " And", " Or", " Not", "<>" };
            String[] replacementStrings = { "&&", "||", "!", "!=" };

            int i = 0;
            foreach (String sub in subtitutionStrings)
            {
                // A word end is required only after letters, so "Android" is not rewritten; "<>"
                // gets no boundary.
                String wordEnd = Char.IsLetter(sub[sub.Length - 1]) ? "\\b" : "";
                String subPattern = String.Format("{0}{3}|{1}{3}|{2}{3}", Regex.Escape(sub), Regex.Escape(sub.ToLower()), Regex.Escape(sub.ToUpper()), wordEnd);
                srcStringBuilder = new StringBuilder(Regex.Replace(srcStringBuilder.ToString(), subPattern, replacementStrings[i++]));
            }
            String examplePattern = @"\b\s*=\s*";
            int index = 0;
            MatchCollection matchCollection = null;
                       
            // The index is never reset. Converted "==" pairs still match at their earlier places,
            // so pass n picks the n-th "=". For "a = 1&& b = 2", pass 1 converts a's "=" and pass
            // 2 takes match 1, b's.
            do
            {
                matchCollection = Regex.Matches(srcStringBuilder.ToString(), examplePattern,RegexOptions.CultureInvariant);
                if (matchCollection.Count == 0)
                {
                    break;
                }
                Match match = matchCollection[index++];
                srcStringBuilder.Remove(match.Index, match.Length);
                srcStringBuilder.Insert(match.Index, "==");
           } while (index < matchCollection.Count);

            if (!allowKeyword)
            {
                return this.EscapeSource(variables, srcStringBuilder);
            }
            return srcStringBuilder.ToString();
        }

        /// <summary>
        /// Translates operators only; nothing is escaped and no names are needed.
        /// </summary>
        internal String ConvertToCSharp(String source)
        {
            return this.ConvertToCSharp(source, null, true);
        }
    }
}
