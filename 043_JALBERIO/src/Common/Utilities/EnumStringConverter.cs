using System;

namespace JALBERIO.Common.Utilities
{
    public class EnumStringConverter
    {
        public static string EnumToString<T>(T value)
        {
            Type t = value.GetType();
            // A value not defined in the enum, such as a combination of flags, gives a null name,
            // and its plain ToString() text is returned instead.
            string name = Enum.GetName(t, value);                   // On recupere un element du type T
            if (name == null)
                return value.ToString();
            System.Reflection.FieldInfo fi = t.GetField(name);      // On recupere les infos dessus (par Reflection)
            if (fi != null)
            {
                EnumAttribute attr =  (EnumAttribute)Attribute.GetCustomAttribute(fi, typeof(EnumAttribute));  // on lit les attributes de type EnumAttribute
                if (attr != null)
                {
                    return attr.Text;   // On renvoi la valeur de l'attribut "EnumAttribute" si trouvé
                }

                // An alias shares its value with the member that carries the text.
                foreach (System.Reflection.FieldInfo alias in t.GetFields(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Static))
                {
                    attr = (EnumAttribute)Attribute.GetCustomAttribute(alias, typeof(EnumAttribute));
                    if (attr != null && alias.GetValue(null).Equals(value))
                    {
                        return attr.Text;
                    }
                }
            }

            // Fields without EnumAttribute fall back to the plain member name.
            return name;                // Sinon on renvoi le nom de l'enum comme chaine de texte
        }
    }
}
