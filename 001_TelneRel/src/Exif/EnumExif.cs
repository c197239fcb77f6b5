namespace TelneRel.Exif
{
    // ReSharper disable InconsistentNaming
    /// <summary>
    /// Discribe photometric interpulation.
    /// </summary>
    public enum PhotometricInterpretation : ushort
    {
        /// <summary>
        /// The numbers are the codes stored in the EXIF/TIFF tag, so renumbering would misread
        /// values taken from files.
        /// </summary>
        RGB = 2,
        YCbCr = 6
    }

    /// <summary>
    /// Discribe PlanarConfiguration.
    /// </summary>
    public enum PlanarConfiguration : ushort
    {
        /// <summary>
        /// A raw tag value outside these members still casts to the enum but matches no name.
        /// </summary>
        ChunkyFormat = 1,
        PlanarFormat = 2
    }

    /// <summary>
    /// Discribe YCbCrPositioning.
    /// </summary>
    public enum YCbCrPositioning : ushort
    {
        Centered = 1,
        CoSited = 2
    }

    /// <summary>
    /// Discribe ResolutionUnit.
    /// </summary>
    public enum ResolutionUnit : ushort
    {
        /// <summary>
        /// Only 2 and 3 are named, so a stored 1 casts to an unnamed value.
        /// </summary>
        Inches = 2,
        Centimeters = 3
    }

    /// <summary>
    /// Discribe gain control.
    /// </summary>
    public enum GainControl : ushort
    {
        /// <summary>
        /// Zero means no gain control, and it is also the default of an unset field.
        /// </summary>
        None = 0,
        LowGainUp = 1,
        HighGainUp = 2,
        LowGainDown = 3,
        HighGainDown = 4
    }

    /// <summary>
    /// Discribe white balance.
    /// </summary>
    public enum WhiteBalance : ushort
    {
        Auto = 0,
        Manual = 1
    }

    /// <summary>
    /// Discribe scene capture type.
    /// </summary>
    public enum SceneCaptureType : ushort
    {
        Standard = 0,
        Landscape = 1,
        Portrait = 2,
        NightScene = 3
    }

    /// <summary>
    /// Discribe scene type.
    /// </summary>
    public enum SceneType : byte
    {
        /// <summary>
        /// This enum is backed by byte rather than ushort, so casts from the raw tag value must use
        /// a byte.
        /// </summary>
        DirectlyPhotographedImage = 0x01
    }

    /// <summary>
    /// Discribe subject distance range.
    /// </summary>
    public enum SubjectDistanceRange : ushort
    {
        Unknown = 0,
        Macro = 1,
        CloseView = 2,
        DistantView = 3
    }

    /// <summary>
    /// Discribe saturation.
    /// </summary>
    public enum Saturation : ushort
    {
        Normal = 0,
        Low = 1,
        High = 2
    }

    /// <summary>
    /// Discribe sharpness.
    /// </summary>
    public enum Sharpness : ushort
    {
        Normal = 0,
        Soft = 1,
        Hard = 2
    }
    // ReSharper restore InconsistentNaming
}
