/*
 * Describes the COM interface of the HTTP call object, and each member maps to a call into the
 * component by its DispId. A caller sets the host, port, URL, credentials, timeouts, proxy,
 * request type and data to post, and adds outgoing headers through the HeadersToSend collection.
 * SubmitRequest takes no arguments, so the request it sends can only be built from what was set on
 * the object before the call. DataReturned, HeadersReceived and WinInetVersion have no setters
 * here, so only the component can change them.
 */
namespace vbXML
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport means no managed code backs this interface: the runtime forwards each call to the
    /// COM object. The member order and DispIds must therefore stay as the component defines them.
    /// </summary>
    [ComImport, TypeLibType((short) 0x10), Guid("8746D9BB-AD11-47AE-82E6-CD72ABC78BF3")]
    public interface XMLHTTPCall___v0
    {
        /// <summary>
        /// The getter and setter share one DispId because COM treats them as the get and put of a
        /// single property.
        /// </summary>
        [DispId(0x68030030)]
        WININET_InternetOpen_Types InternetOpenType
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030030)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030030)]
            [param: In]
            set;
        }
        [DispId(0x6803002f)]
        int InternetOpenFlags
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002f)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002f)]
            [param: In]
            set;
        }
        [DispId(0x6803002e)]
        int HTTPOpenRequestFlags
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002e)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002e)]
            [param: In]
            set;
        }
        [DispId(0x6803002d)]
        string UserAgent
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002d)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002d)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
        [DispId(0x6803002c)]
        string HostName
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002c)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002c)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
        [DispId(0x6803002b)]
        int HostPort
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002b)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002b)]
            [param: In]
            set;
        }
        [DispId(0x6803002a)]
        string HostURI
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002a)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803002a)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Username is a set_/get_ method pair rather than a property because its setter takes the
        /// value by reference. A caller must pass a variable, and since the parameter is In and
        /// Out, the marshaler copies the string back into that variable after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030029)]
        void set_Username([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [DispId(0x68030029), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Username();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030028)]
        void set_Password([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [DispId(0x68030028), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_Password();
        /// <summary>
        /// HeadersToSend has only a getter, so headers are added through the returned collection
        /// rather than by assigning a new one.
        /// </summary>
        [DispId(0x68030027)]
        XMLHTTPHeaders HeadersToSend
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030027)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(0x68030026)]
        XMLHTTPHeaders HeadersReceived
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030026)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// HTTP_Request_Types declares no members, so any value passed here is an integer cast to
        /// the enum. It is passed by reference, so it must be held in a variable.
        /// </summary>
        [DispId(0x68030025), MethodImpl(MethodImplOptions.InternalCall)]
        void set_RequestType([In, Out] ref HTTP_Request_Types p0);
        [DispId(0x68030025), MethodImpl(MethodImplOptions.InternalCall)]
        HTTP_Request_Types get_RequestType();
        [DispId(0x68030024), MethodImpl(MethodImplOptions.InternalCall)]
        void set_HTTPVersion([In, Out] ref HTTP_Versions p0);
        [DispId(0x68030024), MethodImpl(MethodImplOptions.InternalCall)]
        HTTP_Versions get_HTTPVersion();
        [DispId(0x68030023), MethodImpl(MethodImplOptions.InternalCall)]
        void set_DataToPost([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [DispId(0x68030023), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_DataToPost();
        [DispId(0x68030022)]
        string DataReturned
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030022)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(0x68030021), MethodImpl(MethodImplOptions.InternalCall)]
        void set_URL([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030021)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_URL();
        /// <summary>
        /// The three timeouts follow the same by-reference setter pattern as Username. The
        /// interface fixes only that they are int, not their unit.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030020)]
        void set_ConnectTimeOut([In, Out] ref int p0);
        [DispId(0x68030020), MethodImpl(MethodImplOptions.InternalCall)]
        int get_ConnectTimeOut();
        [DispId(0x6803001f), MethodImpl(MethodImplOptions.InternalCall)]
        void set_ReceiveTimeOut([In, Out] ref int p0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803001f)]
        int get_ReceiveTimeOut();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803001e)]
        void set_SendTimeOut([In, Out] ref int p0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803001e)]
        int get_SendTimeOut();
        /// <summary>
        /// SubmitRequest takes nothing and returns nothing, so its outcome can only be seen through
        /// the read-only members or an exception raised from the failed COM call.
        /// </summary>
        [DispId(0x6003003d), MethodImpl(MethodImplOptions.InternalCall)]
        void SubmitRequest();
        [DispId(0x6803003e)]
        string WinInetVersion
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6803003e)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        /// <summary>
        /// ProxyBypass and ProxyName use the by-reference setter too, so a literal string must
        /// first be stored in a variable.
        /// </summary>
        [DispId(0x68030040), MethodImpl(MethodImplOptions.InternalCall)]
        void set_ProxyBypass([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [DispId(0x68030040), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ProxyBypass();
        [DispId(0x6803003f), MethodImpl(MethodImplOptions.InternalCall)]
        void set_ProxyName([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [DispId(0x6803003f), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ProxyName();
    }
}
