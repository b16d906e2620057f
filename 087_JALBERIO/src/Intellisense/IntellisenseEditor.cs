using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Intellisense
{
    /// <summary>
    /// Expression text box: the operators of its syntax are written in ReservedWordColor, the
    /// expression is tokenized by the Parser when refreshed, and it is checked by the evaluator of its
    /// syntax against the Variables.
    /// </summary>
    public class IntellisenseEditor : RichTextBox
    {
        private List<Variable> m_Variables = new List<Variable>();
        private eSyntaxType m_SyntaxType = eSyntaxType.VB;
        private bool m_IgnoreCase = true;
        private Color m_ReservedWordColor = Color.Blue;
        private bool m_Coloring;

        /// <summary>
        /// Raised when the text changes (not while the editor colors its words).
        /// </summary>
        public new event EventHandler OnTextChanged;

        public IntellisenseEditor()
        {
            this.Multiline = true;
            this.TextChanged += new EventHandler(pTextChanged);
        }

        public List<Variable> Variables
        {
            get { return m_Variables; }
        }

        public eSyntaxType SyntaxType
        {
            get { return m_SyntaxType; }
            set { m_SyntaxType = value; }
        }

        public bool IgnoreCase
        {
            get { return m_IgnoreCase; }
            set { m_IgnoreCase = value; }
        }

        public Color ReservedWordColor
        {
            get { return m_ReservedWordColor; }
            set { m_ReservedWordColor = value; }
        }

        /// <summary>
        /// Compiles the text with the evaluator of the syntax type.
        /// </summary>
        public CompilerErrorCollection EvaluateSyntax()
        {
            SyntaxEvaluator evaluator;
            if (m_SyntaxType == eSyntaxType.C)
                evaluator = new CSharpEvaluator();
            else
                evaluator = new VBEvaluator();
            return evaluator.EvaluateSyntax(this.Text, m_Variables);
        }

        /// <summary>
        /// Inserts the text at the caret, replacing the selection.
        /// </summary>
        public void InsertText(string text)
        {
            this.SelectedText = text;
        }

        /// <summary>
        /// Rewrites the expression as the Parser tokenizes it and colors its operators.
        /// </summary>
        public void RefreshExpression()
        {
            if (this.Text.Trim().Length == 0)
                return;
            this.Text = new Parser(m_SyntaxType, LogicOperators(m_SyntaxType), CompareOperators(m_SyntaxType)).Parse(this.Text).Trim();
            pColorReservedWords();
        }

        public static List<ReservedWord> LogicOperators(eSyntaxType syntaxType)
        {
            List<ReservedWord> words = new List<ReservedWord>();
            string[] names = syntaxType == eSyntaxType.C
                ? new string[] { "&&", "||", "!" }
                : new string[] { "AndAlso", "OrElse", "And", "Or", "Xor", "Not" };
            foreach (string name in names)
                words.Add(new ReservedWord(name));
            return words;
        }

        public static List<ReservedWord> CompareOperators(eSyntaxType syntaxType)
        {
            List<ReservedWord> words = new List<ReservedWord>();
            string[] names = syntaxType == eSyntaxType.C
                ? new string[] { "==", "!=", "<=", ">=", "<", ">" }
                : new string[] { "<>", "<=", ">=", "=", "<", ">" };
            foreach (string name in names)
                words.Add(new ReservedWord(name));
            return words;
        }

        private void pColorReservedWords()
        {
            StringComparison comparison = m_IgnoreCase ? StringComparison.InvariantCultureIgnoreCase : StringComparison.InvariantCulture;
            List<ReservedWord> words = LogicOperators(m_SyntaxType);
            words.AddRange(CompareOperators(m_SyntaxType));
            int caret = this.SelectionStart;

            m_Coloring = true;
            this.SelectAll();
            this.SelectionColor = this.ForeColor;
            int start = 0;
            foreach (string token in this.Text.Split(' '))
            {
                if (words.Exists(rw => rw.Word.Equals(token, comparison)))
                {
                    this.Select(start, token.Length);
                    this.SelectionColor = m_ReservedWordColor;
                }
                start += token.Length + 1;
            }
            this.Select(Math.Min(caret, this.TextLength), 0);
            m_Coloring = false;
        }

        private void pTextChanged(object sender, EventArgs e)
        {
            // Colored anew on each change: Mono's RichTextBox keeps the empty tags a deletion leaves behind a colored word,
            // and drew (and threw) past the end of the text.
            if (!m_Coloring)
                pColorReservedWords();
            if (!m_Coloring && OnTextChanged != null)
                OnTextChanged(this, e);
        }
    }
}
