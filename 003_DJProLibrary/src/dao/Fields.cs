/*
 * COM interop view of DAO's Fields collection. It has a short Count and a default indexer that
 * takes a VARIANT name or position, and both use new to hide the base collection's members.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace dao;

[ComImport]
[TypeIdentifier]
[Guid("00000053-0000-0010-8000-00AA006D2EA4")]
public interface Fields : _DynaCollection
{
	[DispId(1610743808)]
	new short Count
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610743808)]
		get;
	}

	[DispId(0)]
	new Field this[[In][MarshalAs(UnmanagedType.Struct)] object Item]
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		get;
	}
}
