/*
 * Represents one named integer state of an enumerated type, built from text through the shared
 * converter and printed back in the "(value,name)" form.
 */
using System;

using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Items;

namespace JALBERIO.Common.Types
{
    [Serializable]
    public class State : NameValueCouple<int, String>, IState
    {
        public State(String name, int val) : base (name, val) { }

        /// <summary>
        /// Gives null instead of throwing whenever the converter yields no name and value pair.
        /// </summary>
        public static IState Parse(String value)
        {
            INameValueCouple<int, String> nVC = Converter.ParseState(value);

            if (nVC != null) return new State(nVC.Name, nVC.Value);
            return null;
        }

        /// <summary>
        /// "(value,name)", e.g. "(3,ON)": the form EnumType.CreateValue(string) reads back.
        /// </summary>
        public override string ToString()
        {
            return "(" + Value + "," + Name + ")";
        }

    }
}
