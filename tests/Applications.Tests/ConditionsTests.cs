/*
 * Checks that the evaluator from the registered IConditionFactory accepts a well-formed condition
 * with nested parentheses and rejects an unclosed parenthesis or two operators in a row. It also
 * checks that comparing two points or a lowercase point name is valid.
 */
using JALBERIO.Common.Conditions;
using JALBERIO.FX.Common;
using Xunit;

namespace Applications.Tests
{
    [Collection("FactoryRepository")]
    public class ConditionsTests
    {
        [Fact]
        public void TheConditionFactoryEvaluatorValidatesConditionSyntax()
        {
            // The plug-in is found the way the editors find it: by its [Factory] interface.
            IConditionEvaluator evaluator = FactoryRepository.GetFactory<IConditionFactory>().CreateEvaluator();

            Assert.True(evaluator.Validate("Fan = 1 And (Mode <> 2 Or Temp > 20)"));
            // Only the closing parenthesis is missing here, so the unbalanced group alone makes
            // the text invalid.
            Assert.False(evaluator.Validate("(Fan = 1 And Mode <> 2"));
            Assert.False(evaluator.Validate("Fan = 1 And Or Mode > 2"));
        }

        [Fact]
        public void AConditionComparingTwoPointsOrNamingOneInLowercaseIsValid()
        {
            IConditionEvaluator evaluator = FactoryRepository.GetFactory<IConditionFactory>().CreateEvaluator();

            Assert.True(evaluator.Validate("Temp > Setpoint"));
            Assert.True(evaluator.Validate("fan = 1 And Order > 2"));
        }
    }
}
