/*
 * A wrapper for a creatable COM HTTP request object. A caller sets the request's properties (URL,
 * request type, HTTP version, data to post, credentials, proxy name and bypass, and connect, send
 * and receive timeouts), then calls SubmitRequest. The filled object can then be handed to
 * ParseWeb on the parser or the DTD. Each property is a get_/set_ pair sharing one DispId, and
 * every setter takes its value by ref.
 */
namespace vbXML
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("F7295472-2B2A-47E8-B68F-59C60DC3ED7E"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class XMLHTTPCallClass : _XMLHTTPCall, XMLHTTPCall
    {
        /// <summary>
        /// Setters are ByRef COM property puts, so C# must pass a variable with ref; a literal
        /// won't compile.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030029), SpecialName]
        public virtual extern void set_Username([MarshalAs(UnmanagedType.BStr), Out, In] ref string p0);
        [DispId(0x68030029), SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_Username();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030028), SpecialName]
        public virtual extern void set_Password([MarshalAs(UnmanagedType.BStr), Out, In] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030028), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_Password();
        /// <summary>
        /// The request type is carried as the HTTP_Request_Types enum and crosses COM as its
        /// underlying value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030025), SpecialName]
        public virtual extern void set_RequestType([Out, In] ref HTTP_Request_Types p0);
        [DispId(0x68030025), SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern HTTP_Request_Types get_RequestType();
        [DispId(0x68030024), SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_HTTPVersion([Out, In] ref HTTP_Versions p0);
        [DispId(0x68030024), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern HTTP_Versions get_HTTPVersion();
        /// <summary>
        /// The body to send is stored as a BSTR string, so binary data must be encoded into a
        /// string first.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030023), SpecialName]
        public virtual extern void set_DataToPost([MarshalAs(UnmanagedType.BStr), Out, In] ref string p0);
        [DispId(0x68030023), SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_DataToPost();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030021), SpecialName]
        public virtual extern void set_URL([MarshalAs(UnmanagedType.BStr), Out, In] ref string p0);
        [DispId(0x68030021), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string get_URL();
        /// <summary>
        /// The three timeouts are plain ints. Connect, receive and send each have their own DispId
        /// and are set independently.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030020), SpecialName]
        public virtual extern void set_ConnectTimeOut([Out, In] ref int p0);
        [DispId(0x68030020), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int get_ConnectTimeOut();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001F), SpecialName]
        public virtual extern void set_ReceiveTimeOut([Out, In] ref int p0);
        [DispId(0x6803001F), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int get_ReceiveTimeOut();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803001E), SpecialName]
        public virtual extern void set_SendTimeOut([Out, In] ref int p0);
        [DispId(0x6803001E), SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int get_SendTimeOut();
        /// <summary>
        /// This is a plain method, not a property accessor. It sends the request using whatever
        /// property values were set beforehand.
        /// </summary>
        [DispId(0x6003003D)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SubmitRequest();
        /// <summary>
        /// The proxy bypass and proxy name properties sit on their own DispIds, apart from the
        /// request properties above.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x68030040), SpecialName]
        public virtual extern void set_ProxyBypass([MarshalAs(UnmanagedType.BStr), Out, In] ref string p0);
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x68030040), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string get_ProxyBypass();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803003F), SpecialName]
        public virtual extern void set_ProxyName([MarshalAs(UnmanagedType.BStr), In, Out] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6803003F), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_ProxyName();
    }
}
