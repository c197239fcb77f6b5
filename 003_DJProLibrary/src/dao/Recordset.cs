/*
 * COM interop view of the DAO Recordset, a cursor with BOF, EOF and NoMatch flags, navigation
 * moves, row access through Fields, and edit calls. Edits follow DAO's order: call AddNew or Edit,
 * set field values, then call Update to save the row. Members bind by DispId, and Fields, at
 * DispId 0, is the default member.
 */
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace dao;

[ComImport]
[DefaultMember("Fields")]
[TypeIdentifier]
[Guid("00000031-0000-0010-8000-00AA006D2EA4")]
public interface Recordset : _DAO
{
	/// <summary>
	/// When BOF and EOF are both true the recordset has no rows, so check them before reading
	/// Fields.
	/// </summary>
	[DispId(101)]
	bool BOF
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(101)]
		get;
	}

	[DispId(105)]
	bool EOF
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(105)]
		get;
	}

	[DispId(112)]
	bool NoMatch
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(112)]
		get;
	}

	[DispId(116)]
	int RecordCount
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(116)]
		get;
	}

	[DispId(0)]
	Fields Fields
	{
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		get;
	}

	[DispId(132)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void AddNew();

	[DispId(133)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void Close();

	[DispId(135)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void Delete();

	[DispId(136)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void Edit();

	[DispId(141)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void MoveFirst();

	[DispId(143)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void MoveNext();

	[DispId(144)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void MovePrevious();

	[DispId(156)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	[return: MarshalAs(UnmanagedType.Struct)]
	object GetRows([In][Optional][MarshalAs(UnmanagedType.Struct)] object NumRows);

	[DispId(168)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void Update([In] int UpdateType = 1, [In] bool Force = false);

	[DispId(169)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void MoveLast([In] int Options = 0);
}
