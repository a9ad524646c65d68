/*
 * Gives names to numeric outcome codes: 0 through 44 follow the CIP general status numbering, a
 * separate block from 80 to 85 covers session, connection, buffer, short-reply and timeout
 * conditions, and 255 is a catch-all.
 */
namespace LogixInterfaceDotNet
{
    public enum CIPErrorCode
    {
        /// <summary>
        /// Zero is the only value meaning no error, and it is also the enum's default, so an unset
        /// field of this type reads as Success.
        /// </summary>
        Success = 0,
        ConnectionFailure = 1,
        ResourceUnavailable = 2,
        InvalidParameterValue = 3,
        PathSegmentError = 4,
        PathDestinationUnknown = 5,
        PartialTransfer = 6,
        ConnectionLost = 7,
        ServiceNotSupported = 8,
        InvalidAttribute = 9,
        AttributeListError = 10,
        AlreadyInRequestedMode = 11,
        ObjectStateConflict = 12,
        ObjectAlreadyExists = 13,
        AttributeNotSettable = 14,
        PriviledgeViolation = 15,
        DeviceStateConflict = 16,
        ReplyDataTooLarge = 17,
        FragmentationOfPrimitiveValue = 18,
        NotEnoughData = 19,
        AttributeNotSupported = 20,
        TooMuchData = 21,
        ObjectDoesNotExist = 22,
        ServiceFragmentationSequenceNotInProgress = 23,
        NoStoredAttributeData = 24,
        StoreOperationFailure = 25,
        RoutingFailureRequestPacketTooLarge = 26,
        RoutingFailureResponsePacketTooLarge = 27,
        MissingAttributeListEntryData = 28,
        InvalidAttributeValueList = 29,
        EmbeddedServiceError = 30,
        VendorSpecificError = 31,
        InvalidParameter = 32,
        WriteOnceValueAlreadyWritten = 33,
        InvalidReplyReceived = 34,
        BufferOverflow = 35,
        InvalidMessageFormat = 36,
        KeyFailureInPath = 37,
        PathSizeInvalid = 38,
        UnexpectedAttributeInList = 39,
        InvalidMemberID = 40,
        MemberNotSettable = 41,
        GroupTwoOnlyServerGeneralFailure = 42,
        UnknownModbusError = 43,
        AttributeNotGettable = 44,
        /// <summary>
        /// Numbering jumps from 44 to 80 here, so casting an arbitrary byte to this enum can give
        /// an undefined value; Enum.IsDefined can check it first.
        /// </summary>
        FailedToGetSessionHandle = 80,
        FailedToGetNetworkConnectionID = 81,
        InvalidBitRequest = 82,
        InsufficientBuffer = 83,
        ResponseTooShort = 84,
        TimeoutWaitingForResponse = 85,
        /// <summary>
        /// 255 is the largest byte value, so every code here fits in one byte.
        /// </summary>
        UnknownError = 255
    }
}
