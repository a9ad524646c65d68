/*
 * Stores and retrieves untyped object values by variable name.
 */
namespace ZalraRex
{
    public interface IVariableManager
    {
        void SetVariable(string variableName, object variableValue);

        object GetVariable(string variableName);
    }
}
