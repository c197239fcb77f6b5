namespace DJProLibrary.SQL;

/// <summary>
/// Comparison operators for filters, including three LIKE forms plus NotLike.
/// </summary>
public enum SqlOperators
{
	Greater,
	Less,
	Equal,
	StartsLike,
	EndsLike,
	Like,
	NotLike,
	LessOrEqual,
	GreaterOrEqual,
	NotEqual
}
