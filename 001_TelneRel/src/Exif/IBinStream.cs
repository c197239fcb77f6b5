/*
 * Exposes a binary file stream as Bin objects: callers read and write whole Bin values, and move
 * through the stream with Stream-style seeking, position and length.
 */
using System.IO;

namespace TelneRel.Exif
{
    /// <summary>
    /// 二値ファイルストリームをバイトオブジェクトにした物
    /// </summary>
    public interface IBinStream
    {
        Bin Read();                                                           // 読み込む
        void Write(Bin bin);                                                  // 書き込む
        void Seek(long offset, SeekOrigin origin);                            // ストリームのシーク
        void SeekBin();                                                       // Sekk(1,SeekOrigin.Current) のエイリアス
        long Position { get; set; }                                           // Stream.Position のエイリアス
        long Length { get; }                                                  // Stream.Length のエイリアス
        /// <summary>
        /// Becomes true once Position reaches Length, so a read loop can test it before each Read.
        /// </summary>
        bool EOF { get; }                                                     // Stream.Position == Stream.Length
    }
}
