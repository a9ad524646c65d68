using System;

namespace ZalraRex
{
    /// <summary>
    /// Tags allow for specially typed tags and the comparision of
    /// data.  Tags are identified with String references.
    /// </summary>
    /// <seealso cref="Tag"/>
    public enum TagState
    {
        /// <summary>
        /// Indicates that the Tag is equal to 0; off; false
        /// </summary>
        Off = 0,
        /// <summary>
        /// Indicates that the Tag is equal to 1; on, true
        /// </summary>
        On = 1
    }
}
