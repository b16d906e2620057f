/*
 * Profile sort orders: by object number, or one of three orderings of input, output and attribute.
 */
namespace JALBERIO.FXCommProN2.Client
{
    public enum eProfileSortOrder
    {
        ObjectNumber = 0,
        Input_Output_Attribute = 1,
        Input_Attribute_Output = 2,
        Attribute_Input_Output = 3
    }
}
