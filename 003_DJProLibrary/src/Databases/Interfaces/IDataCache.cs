/*
 * Cache contract that holds one list as an untyped object and reports whether it has expired.
 */
namespace DJProLibrary.Databases.Interfaces;

internal interface IDataCache
{
	bool IsExpired();

	void SetList(object list);

	object GetList();
}
