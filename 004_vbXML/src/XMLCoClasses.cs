/*
 * Declares twelve empty coclass interfaces, one for each vbXML class. Each inherits an
 * underscore-prefixed dispatch interface and adds no members, so callers see only that base's
 * members. The CoClass attribute tells the C# compiler which class to construct when code writes
 * new on the interface.
 */
namespace vbXML
{
    using System.Runtime.InteropServices;

    // Coclass interfaces: each takes the Guid of its default dispatch interface and names the
    // class that implements it, as type library imports declare them.

    [ComImport, Guid("D923A614-A5B9-4A30-BD81-DC1965CA1F74"), CoClass(typeof(XMLAttributesClass))]
    public interface XMLAttributes : _XMLAttributes
    {
    }

    /// <summary>
    /// Because ComImport and CoClass are both present, new XMLDOMNode() compiles to constructing
    /// XMLDOMNodeClass and casting it to this interface. Without CoClass, the compiler rejects new
    /// on an interface.
    /// </summary>
    [ComImport, Guid("7D86878E-A3FE-486C-9883-ECE92E22FBAB"), CoClass(typeof(XMLDOMNodeClass))]
    public interface XMLDOMNode : _XMLDOMNode
    {
    }

    [ComImport, Guid("D8556EF3-182A-4E26-92B9-CA630D26C9D3"), CoClass(typeof(XMLDOMParserClass))]
    public interface XMLDOMParser : _XMLDOMParser
    {
    }

    [ComImport, Guid("AF10060B-2FEA-428A-94BE-CEB104A91D97"), CoClass(typeof(XMLDTDClass))]
    public interface XMLDTD : _XMLDTD
    {
    }

    [ComImport, Guid("8B22E3ED-B7B5-48F5-A4EE-B01C41DFA054"), CoClass(typeof(XMLDTDAttlistClass))]
    public interface XMLDTDAttlist : _XMLDTDAttlist
    {
    }

    [ComImport, Guid("C43D811B-E6CE-467D-ABAC-18D51A6F2742"), CoClass(typeof(XMLDTDAttributeEnumClass))]
    public interface XMLDTDAttributeEnum : _XMLDTDAttributeEnum
    {
    }

    [ComImport, Guid("DFDA59EE-CAE5-43CC-9E67-CB8D54CD1319"), CoClass(typeof(XMLDTDElementsClass))]
    public interface XMLDTDElements : _XMLDTDElements
    {
    }

    [ComImport, Guid("C8A5AB1D-D083-473A-87AA-D2E7A6F96AF4"), CoClass(typeof(XMLDTDSubElementsClass))]
    public interface XMLDTDSubElements : _XMLDTDSubElements
    {
    }

    [ComImport, Guid("C9C10987-DC96-4A21-9D63-6537DC696F85"), CoClass(typeof(XMLHTTPCallClass))]
    public interface XMLHTTPCall : _XMLHTTPCall
    {
    }

    [ComImport, Guid("03A1AE6F-441A-4CE3-A57B-5C43AB9AD04F"), CoClass(typeof(XMLHTTPHeadersClass))]
    public interface XMLHTTPHeaders : _XMLHTTPHeaders
    {
    }

    /// <summary>
    /// The class for this interface also raises events through __XMLSAXParser_Event, which is a
    /// separate source interface and not a base here.
    /// </summary>
    [ComImport, Guid("5FEBF571-4769-4712-9CEE-D09692D20FC2"), CoClass(typeof(XMLSAXParserClass))]
    public interface XMLSAXParser : _XMLSAXParser
    {
    }

    /// <summary>
    /// This Guid differs from the one on _XMLUtility, so COM treats the two as distinct interfaces.
    /// </summary>
    [ComImport, Guid("32D031CD-58B3-4AF0-BCB4-B094FCD8F6D5"), CoClass(typeof(XMLUtilityClass))]
    public interface XMLUtility : _XMLUtility
    {
    }
}
