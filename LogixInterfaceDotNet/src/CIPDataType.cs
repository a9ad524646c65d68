namespace LogixInterfaceDotNet
{
    /// <summary>
    /// Members are listed out of numeric order, so sorting by declaration is not sorting by code.
    /// </summary>
    public enum CIPDataType
    {
        StructType = 160,
        StringType = 218,
        BoolType = 193,
        SIntType = 194,
        USIntType = 0xc6,
        IntType = 195,
        UIntType = 0xc7,
        DIntType = 196,
        UDIntType = 200,
        LIntType = 197,
        DWordType = 0xd3,
        LWordType = 201,
        RealType = 202,
        LRealType = 203,
        /// <summary>
        /// The controller's own STRING structure (handle 0x0FCE), the second string type code.
        /// </summary>
        LogixStringType = 0x0FCE,
        /// <summary>
        /// Lies outside the range of every type code above and acts as a marker rather than a type.
        /// </summary>
        ErrorType = ushort.MaxValue
    }
}
