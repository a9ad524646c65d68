/*
 * Declares a safety-system event delegate and three scope data delegates: one with no data, one
 * numeric and one string.
 */
namespace ZalraRex
{
    #region Delegates

    public delegate void SafetySystemEventDelegate(SafetySystemEventArgs e);
    public delegate void ScopeNoDataEventDelegate();
    public delegate void ScopeDataNumberEventDelegate(double Value);
    public delegate void ScopeDataStringEventDelegate(string Value);

    #endregion
}
