/*
 * Names four filter kinds: prefix, maximum length, postfix and regular expression.
 */
namespace ZalraRex
{
    public enum Filter
    {
        Prefix,
        MaximumLength,
        Postfix,
        RegularExpression
    }
}
