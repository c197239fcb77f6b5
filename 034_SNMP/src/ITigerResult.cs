/// <summary>
/// Holds a read's error status, error index and raw value bytes.
/// </summary>
public interface ITigerResult
{
    int ErrorStatus { get; set; }
    int ErrorIndex { get; set; }
    byte[] Value { get; set; }
}
