''' <summary>
''' Fourteen named format kinds with implicit Integer values 0 through 13 in declaration order, so
''' inserting or reordering members shifts later values.
''' </summary>
Public Enum tbFormats
    SpacedAlphaNumeric
    NoSpacedAlphaNumeric
    SpacedAlphabetic
    NoSpacedAlphabetic
    UnsignedNumber
    SignedNumber
    UnsignedFloatingPointNumber
    SignedFloatingPointNumber
    UnsignedFixedPointNumber
    SignedFixedPointNumber
    HexadecNumber
    OctalNumber
    BynaryNumber
    UserDefined
End Enum
