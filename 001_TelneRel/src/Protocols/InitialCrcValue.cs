// ReSharper disable once CheckNamespace
namespace TelneRel.Protocols
{
    /// <summary>
    /// Discribe the initial CRC value.
    /// </summary>
    public enum InitialCrcValue
    {
        /// <summary>
        /// These are 16-bit starting values for the CRC register. NonZero1 sets all 16 bits.
        /// </summary>
        Zeros = 0,
        NonZero1 = 0xffff,
        NonZero2 = 0x1D0F
    }
}
