/*
 * Declares the enumerations that the component's COM interfaces take and return: error numbers,
 * validation choices, node kinds, DTD attribute and element rules, and HTTP request settings. Each
 * enum carries its own Guid, which fixes its identity in the type library. Changing a member's
 * value changes the number sent across COM, so values are not free to be renumbered.
 */
namespace vbXML
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("4359F49C-8089-4D3D-9DB2-D2A214E857DE")]
    public enum XML_Errors
    {
        /// <summary>
        /// The error numbers are consecutive, each one greater than the one before, up to
        /// vbXML_ERROR_PORTOUTOFRANGE. A member appended without a value would therefore take
        /// -2146875812.
        /// </summary>
        vbXML_ERROR_WININETERROR = -2146875826,
        vbXML_ERROR_HTTPERROR = -2146875825,
        vbXML_ERROR_MALFORMEDXML = -2146875824,
        vbXML_ERROR_UNSUPPORTED = -2146875823,
        vbXML_ERROR_MALFORMEDDTD = -2146875822,
        vbXML_ERROR_NODTDTOVALIDATEWITH = -2146875821,
        vbXML_ERROR_INVALIDXML = -2146875820,
        vbXML_ERROR_UNKNOWNREQUESTTYPE = -2146875819,
        vbXML_ERROR_UNKNOWNPROTOCOLTYPE = -2146875818,
        vbXML_ERROR_ATTRIBUTENOTFOUND = -2146875817,
        vbXML_ERROR_TAGNOTFOUND = -2146875816,
        vbXML_ERROR_DTDELEMENTNOTFOUND = -2146875815,
        vbXML_ERROR_UNDEFINEDNAMESPACE = -2146875814,
        vbXML_ERROR_PORTOUTOFRANGE = -2146875813
    }

    [Guid("6315827E-DD0E-410F-A79F-1E7805F256A9")]
    public enum XML_ValidationRules
    {
        /// <summary>
        /// These members have no explicit values, so they count from 0. XML_DONT_VALIDATE is
        /// therefore also the value an unassigned variable of this type holds.
        /// </summary>
        XML_DONT_VALIDATE,
        XML_VALIDATE_WITH_DTD_REFERENCED_IN_FILE,
        XML_VALIDATE_WITH_EXTERNAL_DTD
    }

    [Guid("2F2721C5-5DAE-465D-89C5-4E1318C77BAC")]
    public enum XML_NodeType
    {
        /// <summary>
        /// Numbering starts at 1, so 0, the default of an unset variable, names no node kind.
        /// </summary>
        XML_TAG = 1,
        XML_SPECIAL = 2,
        XML_VALUE = 3
    }

    [Guid("798BE916-D628-4A77-A366-033DA242D18A")]
    public enum XML_DTDAttributeModifiers
    {
        XMLDTD_NODTDATTRIBUTEMODIFIER,
        XMLDTD_REQUIRED,
        XMLDTD_IMPLIED,
        XMLDTD_FIXED
    }

    [Guid("9B70B8E5-C432-44B8-B8CB-6C320B8095B6")]
    public enum XML_DTDAttributeVarieties
    {
        /// <summary>
        /// The members count up from 0 in declaration order, so inserting one in the middle shifts
        /// every value after it.
        /// </summary>
        XMLDTD_NODTDATTRIBUTEVARIETY,
        XMLDTD_CDATA,
        XMLDTD_ENUMERATED,
        XMLDTD_ENTITY,
        XMLDTD_ENTITIES,
        XMLDTD_ID,
        XMLDTD_IDREF,
        XMLDTD_IDREFS,
        XMLDTD_MMTOKEN,
        XMLDTD_MMTOKENS,
        XMLDTD_NOTATION
    }

    [Guid("A72A2BF9-8AAA-4B52-9356-0B33CAC6243E")]
    public enum XML_DTDElementContentRules
    {
        XMLDTD_UNKNOWNCONTENTRULE,
        XMLDTD_ONLY_ONE_FROM_THE_LIST,
        XMLDTD_ZERO_OR_MORE_FROM_THE_LIST,
        XMLDTD_MUST_HAVE_ALL_ELEMENTS_IN_LIST,
        XMLDTD_ONE_ELEMENT,
        XMLDTD_EMPTY,
        XMLDTD_ANY
    }

    [Guid("D29E5515-8BCE-4AA3-AC8E-4A295DFE2CDE")]
    public enum XML_DTDSubElementRules
    {
        /// <summary>
        /// Values start at 1, so 0 names no rule.
        /// </summary>
        XMLDTD_ONLY_ONE = 1,
        XMLDTD_MINIMUM_ONE = 2,
        XMLDTD_ZERO_OR_MORE = 3,
        XMLDTD_ZERO_OR_ONE = 4
    }

    [Guid("F45D4CD0-6271-4D56-8AB1-1D13AF5ABA6F")]
    public enum XML_DTDSubElementVarieties
    {
        /// <summary>
        /// Only 1 and 3 are named, so a 2 cast to this type matches neither member.
        /// </summary>
        XMLDTD_PCDATA = 1,
        XMLDTD_CHILDNODE = 3
    }

    /// <summary>
    /// The request types and HTTP versions that XMLHTTPCall takes. Their values live in the
    /// component's type library, which is not at hand, so no member is declared here.
    /// </summary>
    [Guid("41278F91-5494-444E-80D3-5EA54E1ACA4B")]
    public enum HTTP_Request_Types
    {
    }

    /// <summary>
    /// Like HTTP_Request_Types, this enum has no members. Its values come only from casting
    /// integers, and an unset one reads as 0.
    /// </summary>
    [Guid("30D16FDC-A853-478B-811C-1DE55C06DE8B")]
    public enum HTTP_Versions
    {
    }
}
