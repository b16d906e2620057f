/*
 * Evaluates one condition from a list, chosen by its integer index.
 */
namespace JALBERIO.Common.Conditions
{
    public interface IConditionListEvaluator
    {
        bool EvaluateCondition(int index); 
    }
}
