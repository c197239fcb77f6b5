using System;
using System.Drawing;
using System.IO;

namespace TelneRel.EasterEgg.Gorillas
{
    /// <summary>
    /// The sprites as base64 PNG, of the sizes the board draws: bananas 11x10, gorillas 31x31, the
    /// sun 40x30. The sprite art is not here: each is a placeholder block of one flat colour.
    /// </summary>
    internal static class Helpers
    {
        public static Image StringToImage(string imageString)
        {
            using (MemoryStream ms = new MemoryStream(Convert.FromBase64String(imageString)))
            using (Image image = Image.FromStream(ms))
                return new Bitmap(image);
        }

        public static readonly string Banana0 = "iVBORw0KGgoAAAANSUhEUgAAAAsAAAAKCAYAAABi8KSDAAAAFUlEQVR42mP4f4fhP7GYYVTx4FMMAPFPObz9WFcOAAAAAElFTkSuQmCC";
        public static readonly string Banana1 = "iVBORw0KGgoAAAANSUhEUgAAAAsAAAAKCAYAAABi8KSDAAAAFUlEQVR42mP4dYnhP7GYYVTx4FMMAEFzM0pxxJMxAAAAAElFTkSuQmCC";
        public static readonly string Banana2 = "iVBORw0KGgoAAAANSUhEUgAAAAsAAAAKCAYAAABi8KSDAAAAFUlEQVR42mP4eoLhP7GYYVTx4FMMAJGILNihA1IHAAAAAElFTkSuQmCC";
        public static readonly string Banana3 = "iVBORw0KGgoAAAANSUhEUgAAAAsAAAAKCAYAAABi8KSDAAAAFUlEQVR42mP4sI/hP7GYYVTx4FMMAOGdJmbaS9YdAAAAAElFTkSuQmCC";
        public static readonly string GorillaLeft = "iVBORw0KGgoAAAANSUhEUgAAAB8AAAAfCAYAAAAfrhY5AAAALElEQVR42u3NMQEAAAQAMHEEk05JYnDs2L3oyrkScrlcLpfL5XK5XC6Xv8kXeAtJbnihXp8AAAAASUVORK5CYII=";
        public static readonly string GorillaRight = "iVBORw0KGgoAAAANSUhEUgAAAB8AAAAfCAYAAAAfrhY5AAAALElEQVR42u3NMQEAAAQAMJkEE1E1YnDs2L3oyrkScrlcLpfL5XK5XC6Xv8kXmwTflrLI0vAAAAAASUVORK5CYII=";
        public static readonly string GorillaStop = "iVBORw0KGgoAAAANSUhEUgAAAB8AAAAfCAYAAAAfrhY5AAAALElEQVR42u3NMQEAAAQAMEkEE0xdYnDs2L3oyrkScrlcLpfL5XK5XC6Xv8kXVRKzN690iuoAAAAASUVORK5CYII=";
        public static readonly string SunH = "iVBORw0KGgoAAAANSUhEUgAAACgAAAAeCAYAAABe3VzdAAAAL0lEQVR42u3OoQEAAAwCIP9/2l1gXyDQSZt+FkFBQUFBQUFBQUFBQUFBQUFBweUAbkgCwzBTdPQAAAAASUVORK5CYII=";
        public static readonly string SunO = "iVBORw0KGgoAAAANSUhEUgAAACgAAAAeCAYAAABe3VzdAAAAMElEQVR42u3OIQEAAAgDsPePQsmTAI+YmF866WcRFBQUFBQUFBQUFBQUFBQUFBS8LBgwdDVV8znaAAAAAElFTkSuQmCC";
    }
}
