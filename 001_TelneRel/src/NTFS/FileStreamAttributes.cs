/*
 * Bit flags for stream attributes; each value is a distinct power of two, so flags combine with
 * bitwise OR, and None is zero.
 */
using System;
using System.IO.Compression;
using Microsoft.Win32.SafeHandles;

namespace TelneRel.NTFS
{
    [Flags]
    public enum FileStreamAttributes
    {
        None = 0,

        ModifiedWhenRead = 1,
        ContainsSecurity = 2,
        ContainsProperties = 4,
        Sparse = 8
    };
}
