using System;
using System.Collections.Generic;
using System.Text;

namespace Intellisense
{
    ///<summary>
    ///A simple expression parser for VB, where operators are mapped to the compare paramenters.
    ///</summary>
    public class Parser
    {
        /// <summary>
        /// Hold the result of syntaxedit
        /// </summary>
        private class ElementInfo
        {
            public string   Word;
            public int      Index;
            public ElementType Type;
            public ReservedWord WrappedWord;

            public ElementInfo(string word, int index, ElementType type, ReservedWord rw)
            {
                Word  = word;
                Index = index;
                Type  = type;
                WrappedWord = rw;
            }

            public override string ToString()
            {
                return Word + " : " + Type.ToString();
            }
        }

        /// <summary>
        /// Word composition
        /// </summary>
        private enum ElementType { Unknown, Variable, Value, CompareOperator, LogicOperator, OpenParenthesis, CloseParenthesis }

        /// <summary>
        /// Elements to manage during editing
        /// </summary>
        private List<ElementInfo> m_Elements;

        /// <summary>
        /// Logic  operators
        /// </summary>
        private List<ReservedWord> m_LogicOperators;

        /// <summary>
        /// Object comparating operators
        /// </summary>
        private List<ReservedWord> m_CompareOperators;

        StringComparison m_Comparison;

        /// <summary>
        /// Use this constructor to specify the VB logic and object compatre operators
        /// </summary>
        public Parser(eSyntaxType syntaxType, List<ReservedWord> oLogicOperators, List<ReservedWord> oCompareOperators)
        {
            m_LogicOperators   = oLogicOperators;
            m_CompareOperators = oCompareOperators;
            m_Elements         = new List<ElementInfo>();

            m_SyntaxType       = syntaxType;
            // C matches operators case-sensitively; VB and Pascal ignore case.
            m_Comparison       = StringComparison.InvariantCultureIgnoreCase;

            if (m_SyntaxType == eSyntaxType.C)
                m_Comparison = StringComparison.InvariantCulture;
        }

        private eSyntaxType m_SyntaxType;

        /// <summary>
        /// Parse that convert a textual expression into a tokenized one.
        /// </summary>
        /// <param name="expression">expression that am set with operator not wrapped</param>
        /// <returns>syntax expression with operator wrapped</returns>
         public string Parse(string expression)
        {
            int elementcount = 0;
            m_Elements.Clear();
            // Only the text before the first line break is parsed, and only when that break is not
            // the first character after trimming.
            expression = Purify(expression);
            ElementType elementType;
            ReservedWord rw = null;

            char[] chars = expression.ToCharArray();
            StringBuilder word = new StringBuilder();

            elementType = ElementType.Variable;

            // Split the expression into words and add them to a list
            for (int i = 0; i<chars.Length; i++)
            {
                char c = chars[i];

                if (!Char.IsWhiteSpace(c))  
                {
                    // Line it's a symbol or it's an open or close parenthesis
                    // Line the previous word is a compare operator or it's an empty string
                    if (Char.IsSymbol(c) || c == '(' || c == ')')   
                    {
                        // Symbols and parentheses start a new word. A run of them stays together
                        // as one compare-operator candidate, so "((" becomes a single element and
                        // is never typed as a parenthesis.
                        if (elementType == ElementType.CompareOperator || word.Length == 0)
                        {
                            // Add next char case is a  compare operator or the word is empty
                            word.Append(c);
                            // This also applies to "(" or ")" met with an empty buffer; the later
                            // pass retypes single parentheses by their text.
                            elementType = ElementType.CompareOperator;
                        }
                        else
                        {
                            // Add the word to the list
                            m_Elements.Add(new ElementInfo(word.ToString(), elementcount++, elementType, null));
                            word = new StringBuilder();
                            word.Append(c);
                            elementType = ElementType.CompareOperator;
                        }
                    }
                    else
                    {
                        word.Append(c);
                    }

                    //
                    // Handle cases where we know we've reached the end of a compare operator
                    //
                    // Delimination cases:
                    //          1. +   2. <=
                    //
                    // Delimination cases:
                    //          1. 23+  2. 77<=23
                    //    Even if there's no space between the values, the math operator
                    //    just preceding the compare operator always signifies that
                    //    the word preceding that math operator was just completed.
                    if ((rw = IsCompareOperator(word.ToString())) != null)
                    {
                        // An operator is closed only when appending the next character would not
                        // form a longer operator, so "<=" is not split into "<" and "=". At the
                        // last character nothing is added here and the final flush records the
                        // operator with a null wrapped word.
                        if (i < chars.Length - 1 && IsCompareOperator(word.ToString() + chars[i + 1]) == null)
                        {
                            // The next char after the compare operator is not a compare operator
                            // add the word composition to the list
                            elementType = ElementType.CompareOperator;
                            // The wrapped word is kept for compare operators, but only logic
                            // operators are replaced by it in the output.
                            m_Elements.Add(new ElementInfo(word.ToString(), elementcount++, elementType, rw));
                            
                            //IMPORTANT: set element type as variable again and make a new string buffer
                            elementType = ElementType.Variable;
                            word = new StringBuilder();
                        }
                    }
                    //
                    // Handle cases where we know we've reached the end of a logic operator
                    //
                    // Delimination cases:
                    //
                    //      1. TRUE && FALSE  2. (TRUE) && (FALSE)
                    //    3. TRUE || (FALSE)   4. (TRUE || (FALSE))    
                    else if ((rw = IsLogicOperator(word.ToString())) != null)
                    {
                        // In C syntax a logic operator ends as soon as its text matches. Otherwise
                        // it must be followed by whitespace, so a variable such as "ORDER" is not
                        // cut at "OR". A logic operator at the very end is never recognized here.
                        if (m_SyntaxType == eSyntaxType.C || ((i < chars.Length - 1  && Char.IsWhiteSpace(chars[i + 1]))))
                        {
                            elementType = ElementType.LogicOperator;
                            m_Elements.Add(new ElementInfo(word.ToString(), elementcount++, elementType, rw));
                            elementType = ElementType.Variable;
                            word = new StringBuilder();
                        }
                    }
                }
                else
                {
                    // if just be found a space and the the string buffer isn't empty 
                    // add the word to the list and make a new string buffer
                    if (word.Length > 0)
                    {
                        // A word flushed by whitespace keeps whatever type was current, so
                        // leftover symbols stay typed as compare operators.
                        m_Elements.Add(new ElementInfo(word.ToString(), elementcount++, elementType, null));
                        word = new StringBuilder();
                    }
                }
            }

            // Handle the very last word
            if (word.Length > 0)
            {
                m_Elements.Add(new ElementInfo(word.ToString(), elementcount++, elementType, null));
                word = new StringBuilder();
            }

            // Perfect word elements
            for (int i = 0; i < m_Elements.Count; i++)
            {
                ElementInfo element = m_Elements[i];
                
                if (element.Word == "(")
                    element.Type = ElementType.OpenParenthesis;

                if (element.Word == ")")
                    element.Type = ElementType.CloseParenthesis;

                double dVar;
                // Any text that parses as a number under the current culture becomes a value,
                // overriding any earlier type, including compare operators.
                if (Double.TryParse(element.Word, out dVar))
                    element.Type = ElementType.Value;

                // Char.IsNumber on index 0 assumes a non-empty word; every stored word has at
                // least one character.
                if (element.Type == ElementType.Variable && Char.IsNumber(element.Word, 0))
                {
                    //
                    // Cover an edge condition - Can't start a variable with a number
                    //
                    element.Type = ElementType.Unknown;
                }
            }

            //
            // Finally, its time to tokenize the expression.
            //

            word = new StringBuilder();

            for (int i = 0; i < m_Elements.Count; i++)
            {
                ElementInfo element = m_Elements[i];

                // Parentheses get no leading space and every element gets a trailing one, so "( a
                // )" comes out as "(a)" after the spacing pass.
                if (i > 0 && element.Type != ElementType.OpenParenthesis && element.Type != ElementType.CloseParenthesis)
                {
                    word.Append(" ");
                }

                if (element.Type == ElementType.LogicOperator && element.WrappedWord != null)
                {
                    word.Append(element.WrappedWord.Word);
                }
                else
                {
                    word.Append(element.Word);
                }

                word.Append(" ");
			}

			// This is where the spacing mathematics is performed:
			word.Replace("  ", " ");
			word.Replace("( ", "(");
			word.Replace(" )", ")");

            return word.ToString();
        }

        private ReservedWord IsLogicOperator(string word)
        {
            // The first match in list order wins. Matching ignores case except in C syntax.
            return m_LogicOperators.Find(rw => rw.Word.Equals(word, m_Comparison));
        }

        private ReservedWord IsCompareOperator(string word)
        {
            return m_CompareOperators.Find(rw => rw.Word.Equals(word, m_Comparison));
        }

        private string Purify(string expression)
        {
            expression = expression.Trim();
            int location = expression.IndexOf('\n');
            // A line break at index 0 cannot remain after Trim, so any break found here ends the
            // first line.
            if (location > 0)
            {
                expression = expression.Substring(0,location);
            }

            return expression;
        }
    }

    public enum eSyntaxType 
    {
        VB = 1,
        C = 2,
        Pascal = 3

    }
}
