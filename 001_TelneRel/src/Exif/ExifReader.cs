using System;

namespace TelneRel.Exif
{
    /// <remarks>
    ///	The compression scheme used for the image data.
    /// ExifTool: Compression
    ///	TIFF: NoTag 
    ///	</remarks>
    public enum Compression : ushort
    {
        /// <summary>
        ///	non-compression.
        /// </summary>
        Uncompressed = 0x0001,

        /// <summary>
        ///	JPEG Compression.
        /// </summary>
        JPEGCompression = 0x0006
    }

    ///	<remarks>
    ///	Indicates the color space information tag (ColorSpace) 
    ///	defined in Exif. 
    /// ExifTool: ColorSpace
    ///	TIFF: NoTag 
    ///	EXIF2.3
    ///		https://www.exiv2.org/tags.html
    ///	</remarks>
    public enum ColorSpace : ushort
    {
        /// <summary>
        /// Values read from a file still cast to ColorSpace when unlisted; check Enum.IsDefined
        /// before switching on them.
        /// </summary>
        sRGB = 0x0001,
        Uncalibrated = 0xFFFF,
    }

    ///	<remarks>
    ///	Indicates the image sensor type on the camera or input device
    /// ExifTool: FileSource
    ///	TIFF: NoTag 
    ///	</remarks>
    public enum FileSource : byte
    {
        DSC = 0x03,
    }

    /// <summary>
    /// Members hold ASCII character codes: North is 0x4E, the letter 'N', and South 0x53, 'S'.
    /// </summary>
    public enum GPSLatitudeRef : byte
    {
        North = 0x4E,
        South = 0x53,
    }

    /// <summary>
    /// Also ASCII letters: West 0x57 'W', East 0x45 'E'.
    /// </summary>
    public enum GPSLongitudeRef : byte
    {
        West = 0x57,
        East = 0x45,
    }

    /// <remarks>
    /// The GPSAltitudeRef is specified as follows; sea level is the reference
    ///	value and the altitude at sea level is 0. The GPSAltitude is expressed
    ///	as an absolute value.
    /// 
    /// Data type : Byte
    /// If the reference is sea level and the altitude is above sea level, 0 is given. 
    /// If the altitude is below sea level, a value of 1 is given and the altitude 
    ///		is indicated as an absolute value in the GPSAltitude tag. 
    /// </remarks>
    public enum GPSAltitudeRef : byte
    {
        AboveSeaLevel = 0x00,
        BelowSeaLevel = 0x01,
    }

    /// <remarks>
    /// Indicates the status of the GPS receiver when the image is recorded.
    /// ExifTool: Status
    ///	TIFF: Baseline 
    /// </remarks>
    public enum GPSStatus : byte
    {
        /// <summary>
        /// ASCII 'A' (0x41) and 'V' (0x56); a byte of 0 matches neither member.
        /// </summary>
        MeasurementInProgress = 0x41,
        MeasurementInteroperability = 0x56,
    }

    /// <remarks>
    /// Indicates whether the GPS signal is received in "2D measurement" 
    /// or "3D measurement".
    /// </remarks>
    public enum GPSMeasureMode : byte
    {
        /// <summary>
        /// These are the characters '2' and '3' (0x32, 0x33), not the numbers 2 and 3.
        /// </summary>
        TwoDimensional = 0x32,
        ThreeDimensional = 0x33,
    }

    /// <remarks>
    /// Represents the unit used to express GPS receiver travel speed.
    ///	Defined values
    ///		K ; Kilometers per hour
    ///		M ; Miles per hour
    ///		N ; Knots
    /// </remarks>
    public enum GPSSpeedRef : byte
    {
        /// <summary>
        /// ASCII 'K', 'M' and 'N'. Knots shares 0x4E with GPSLatitudeRef.North, so a raw byte means
        /// something only with the tag it came from.
        /// </summary>
        KilometersPerHour = 0x4B,
        MilesPerHour = 0x4D,
        Knots = 0x4E,
    }

    /// <remarks>
    /// Reference ; GPS Active information EXIF2.3 table
    /// (http://www.exif.org/Exif2-2.PDF)
    /// </remarks>
    public enum GPSDirectionRef : byte
    {
        /// <summary>
        /// ASCII 'T' and 'M'; MagneticDirection shares 0x4D with the miles members.
        /// </summary>
        TrueDirection = 0x54,
        MagneticDirection = 0x4D,
    }

    /// <remarks>
    ///	Unit used to express the distance to the destination.
    /// Defined values; K=Kilometers M=state Miles N=Knots
    ///	</remarks>
    public enum GPSDistanceRef : byte
    {
        Kilometers = 0x4B,
        Miles = 0x4D,
        Knots = 0x4E,
    }

    /// <summary>
    /// Unlike the GPS reference enums, these are plain numbers 0 and 1, stored as ushort.
    /// </summary>
    public enum GPSDifferential : ushort
    {
        MeasurementWithoutDifferentialCorrection = 0,
        DifferentialCorrectionApplied = 1,
    }

    ///	<remarks>
    ///	The exposure mode set when the image was shot. In auto-bracketing mode,
    ///	the camera shoots a series of frames of the same scene at different
    ///	exposure settings.
    /// ExifTool: ExposureMode
    ///	TIFF: NoTag 
    /// EXIF2.3: 41986 
    ///	</remarks>
    public enum ExposureMode : ushort
    {
        /// <summary>
        /// Numeric codes from 0, so default(ExposureMode) is Auto.
        /// </summary>
        Auto = 0,
        Manual = 1,
        AutoBracket = 2,
    }

    ///	<remarks>
    ///	tell if a special processing has been applied to the image data.
    /// ExifTool: CustomRendered
    ///	TIFF: NoTag 
    /// EXIF2.3: 41985 
    ///	</remarks>
    public enum CustomRendered : ushort
    {
        NormalProcess = 0,
        CustomProcess = 1,
    }

    ///	<remarks>
    ///	the Contrast tag gives the direction of contrast processing applied 
    /// by the camera at the time the image was.
    /// ExifTool: Contrast
    ///	TIFF: NoTag 
    /// EXIF2.3: 37848 
    ///	</remarks>
    public enum Contrast : ushort
    {
        Normal = 0,
        Soft = 1,
        Hard = 2,
    }
}
