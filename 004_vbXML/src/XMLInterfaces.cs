namespace vbXML
{
    using System.Runtime.InteropServices;

    // Dispatch interfaces that the classes name. Their members are not declared, since nothing
    // here calls them, and there is no COM under Mono to call them through.

    [ComImport, Guid("B6CF0792-E40A-4A34-8858-7E1D0435ED3C"), TypeLibType((short) 4304)]
    public interface _XMLUtility
    {
    }

    [ComImport, Guid("91088F0D-962F-4E3B-B42C-DEA95C36D321"), TypeLibType((short) 4304)]
    public interface XMLAttribute
    {
    }

    [ComImport, Guid("EA030F40-8714-4299-BBDF-0BC0EFE9DD6C"), TypeLibType((short) 4304)]
    public interface XMLDTDAttribute
    {
    }

    [ComImport, Guid("AC98F2EF-785A-4B3E-B848-C951598EF44A"), TypeLibType((short) 4304)]
    public interface XMLDTDElement
    {
    }

    [ComImport, Guid("B5CDE8B9-9255-443D-972E-63ABD4D2F0AC"), TypeLibType((short) 4304)]
    public interface XMLDTDSubElement
    {
    }

    /// <summary>
    /// The event interface of XMLSAXParserClass; it is a source interface, so no member is called.
    /// </summary>
    [ComImport, Guid("37C37717-0CFC-40D8-908D-1D3303481C4A"), TypeLibType((short) 16), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface __XMLSAXParser_Event
    {
    }
}
