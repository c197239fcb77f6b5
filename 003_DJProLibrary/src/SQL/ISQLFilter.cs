namespace DJProLibrary.SQL;

/// <summary>
/// Any type that can render itself as a SQL filter string exposes it as FilterString.
/// </summary>
public interface ISQLFilter
{
	string FilterString { get; }
}
