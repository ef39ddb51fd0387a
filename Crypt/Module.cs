using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// Our PInvoke wrapper
/// </summary>
class Module
{
	/// <summary>
	/// Declared for native code elsewhere; the extern has no managed body.
	/// </summary>
	[SuppressUnmanagedCodeSecurity, MethodImplAttribute(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int gz(int p0, int p1, int p2);
}
