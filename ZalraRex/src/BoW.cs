using System.ComponentModel;

namespace ZalraRex
{
    /// <summary>
    /// The type of keyboard to display
    /// </summary>
    [Category("Keyboard Type")]
    [Description("Type of keyboard to use")]
    public enum BoW
    {
        /// <summary>
        /// Standard is the first member and so the default value.
        /// </summary>
        Standard,
        Alphabetical,
        Kids
    }
}
