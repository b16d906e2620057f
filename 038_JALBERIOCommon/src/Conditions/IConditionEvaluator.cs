using System;
using System.Collections.Generic;

using JALBERIO.Common.Items;

namespace JALBERIO.Common.Conditions
{
    /// <summary>
    /// Represents a evaluator of System Conditions in a CAPS project.
    /// </summary>
    public interface IConditionEvaluator
    {
        /// <summary>
        /// A list of error messages produced during validations or evaluations.
        /// </summary>
        List<String> ErrorMessages
        {
            // Collects messages from Validate and Evaluate calls.
            get;
        }

        /// <summary>
        /// Validates a condition.
        /// </summary>
        /// <param name="expression">The condition's expression.</param>
        /// <returns>True for a valid expression, otherwise false.</returns>
        bool Validate(string expression);

        /// <summary>
        /// Validates a condition.
        /// </summary>
        /// <param name="cond">The condition.</param>
        /// <returns>True for a valid expression, otherwise false.</returns>
        bool Validate(ICondition cond);

        /// <summary>
        /// Evaluates a condition.
        /// </summary>
        /// <param name="cond">The condition.</param>
        /// <returns>True if the condition was met, otherwise false.</returns>
        bool Evaluate(ICondition cond);

        /// <summary>
        /// Converts a condition's expression where variables are identified by name, into one
        /// containing the variables' keys.
        /// </summary>
        /// <param name="source">A source system condition expression containing variable names.</param>
        /// <param name="variables">A list containing all variable names used in the system condition expression.</param>
        /// <param name="networkItems">A list of network items which will be scanned for the corresponding variable keys.</param>
        /// <returns>A system condition expression containing variable keys rather than names.</returns>
        string ConvertNamesToKeys(string source, List<String> variables, List<INetworkItem> networkItems);

        /// <summary>
        /// Converts a condition's expression where variables are identified by keys, into one
        /// containing the variables' names.
        /// </summary>
        /// <param name="expressionWithKeys">A source system condition expression containing variable keys.</param>
        /// <param name="networkItems">A list of network items which will be scanned for the corresponding variable names.</param>
        /// <returns>A system condition expression containing variable names rather than keys.</returns>
        string ConvertExpression(string expressionWithKeys, List<INetworkItem> networkItems);

        /// <summary>
        /// Extracts a list of variable names from a string expression.
        /// </summary>
        /// <param name="expression">The system condition expression string</param>
        /// <returns>A list of variable names. The list may be empty, but not null.</returns>
        List<string> ExtractVariableNames(String expression);

        /// <summary>
        /// Extracts a list of variable keys from a system condition expression string.
        /// </summary>
        /// <param name="expressionWithKeys"></param>
        /// <returns></returns>
        List<string> ExtractVariableKeys(String expressionWithKeys);

        /// <summary>
        /// Finds all variables within a list of network items by looking for variable names.
        /// </summary>
        /// <param name="varNames">A list of variable names which must be found. Must not be null.</param>
        /// <param name="networkItems">A list of existing network items. Must not be null.</param>
        /// <returns>A list of all variables found, which may be empty.</returns>
        IList<INetworkItem> FindNetworkItemsByName(List<string> varNames, List<INetworkItem> networkItems);

        /// <summary>
        /// Finds all variables within a list of network items by looking for variable keys.
        /// </summary>
        /// <param name="varNames">A list of variable keys which must be found. Must not be null.</param>
        /// <param name="networkItems">A list of existing network items. Must not be null.</param>
        /// <returns>A list of all variables found, which may be empty.</returns>
        IList<INetworkItem> FindNetworkItemsByKey(List<string> varNames, List<INetworkItem> networkItems);
    }
}
