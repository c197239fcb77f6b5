using System;

namespace TelneRel.EasterEgg.LunarLander
{
    class MathFuncs
    {
        /// <summary>
        /// Brings the angle into 0 to 2π by adding or subtracting whole turns; for example, -π/2
        /// becomes 3π/2, and exactly 2π is left unchanged.
        /// </summary>
        public static double NormalizeAngle(double angle)
        {
            while (angle < 0)
                angle += Math.PI * 2;

            while (angle > Math.PI * 2)
                angle -= Math.PI * 2;

            return angle;
        }

        public static double DegreesToRadians(double angle)
        {
            return angle * Math.PI / 180.0f;
        }

        public static double RadiansToDegrees(double angle)
        {
            return angle / Math.PI * 180.0f;
        }
    }
}
