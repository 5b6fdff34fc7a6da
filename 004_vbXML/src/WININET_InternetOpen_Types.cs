/*
 * Session access types numbered as WinINet's InternetOpen constants; because PRECONFIG is 0, it is
 * also this enum's default value.
 */
namespace vbXML
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("CDB3E749-9EFD-44FB-A7D5-8ADADC745AD3")]
    public enum WININET_InternetOpen_Types
    {
        INTERNET_OPEN_TYPE_DIRECT = 1,
        INTERNET_OPEN_TYPE_PRECONFIG = 0,
        INTERNET_OPEN_TYPE_PRECONFIG_WITH_NO_AUTOPROXY = 4,
        INTERNET_OPEN_TYPE_PROXY = 3
    }
}
