/*
 * Declares the few ADOX COM types the program touches: the key kind passed when appending a key,
 * and the property collection used to set provider column options. Each type is matched to the
 * type library by its GUID and name.
 */
namespace ADOX;

using System;
using System.Collections;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

[TypeIdentifier("00000600-0000-0010-8000-00aa006d2ea4", "ADOX.KeyTypeEnum")]
public enum KeyTypeEnum
{
    adKeyPrimary = 1,
    adKeyForeign = 2,
    adKeyUnique = 3
}
[ComImport]
[TypeIdentifier]
[DefaultMember("Value")]
[Guid("00000503-0000-0010-8000-00AA006D2EA4")]
public interface Property
{
    object Value
    {
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Struct)]
        get;
        [DispId(0)]
        [param: In]
        [param: MarshalAs(UnmanagedType.Struct)]
        set;
    }
}
[ComImport]
[TypeIdentifier]
[Guid("00000504-0000-0010-8000-00AA006D2EA4")]
public interface Properties : _Collection, IEnumerable
{
    /// <summary>
    /// Takes a name or index as a variant; MSAccessControl passes provider property names such as
    /// "AutoIncrement".
    /// </summary>
    Property this[[MarshalAs(UnmanagedType.Struct), In] object Item]
    {
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get;
    }
}
