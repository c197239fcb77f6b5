/*
 * COM interop view of the DAO Database object that declares a subset of its members: Name,
 * TableDefs, Close, Execute and OpenRecordset. TypeIdentifier together with the Guid lets this
 * local declaration count as the same type as DAO's own interface. Calls bind by the DispId on
 * each member.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace dao;

[ComImport]
[DefaultMember("TableDefs")]
[TypeIdentifier]
[Guid("00000071-0000-0010-8000-00AA006D2EA4")]
public interface Database : _DAO
{
	[DispId(1610809346)]
	string Name
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809346)]
		[return: MarshalAs(UnmanagedType.BStr)]
		get;
	}

	/// <summary>
	/// DispId 0 makes TableDefs the COM default member, which matches the DefaultMember attribute
	/// on the interface.
	/// </summary>
	[DispId(0)]
	TableDefs TableDefs
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		get;
	}

	[DispId(1610809358)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void Close();

	[DispId(1610809359)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void Execute([In][MarshalAs(UnmanagedType.BStr)] string Query, [In][Optional][MarshalAs(UnmanagedType.Struct)] object Options);

	[DispId(1610809383)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	[return: MarshalAs(UnmanagedType.Interface)]
	Recordset OpenRecordset([In][MarshalAs(UnmanagedType.BStr)] string Name, [In][Optional][MarshalAs(UnmanagedType.Struct)] object Type, [In][Optional][MarshalAs(UnmanagedType.Struct)] object Options, [In][Optional][MarshalAs(UnmanagedType.Struct)] object LockEdit);
}
