using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace TelneRel.EasterEgg.LunarLander
{
    /// <summary>
    /// Terrain as a polyline from x=0 to Width, with flat landing strips, anchored to the bottom of
    /// the screen.
    /// </summary>
    internal class Ground
    {
        private const int landingStripWidth = 30;

        public List<PointF> points;
        public int TotalHeight = 100;
        public int ScreenHeight = 480;
        public int Width = 200;

        public Ground()
        {
            points = new List<PointF>();
        }

        public void GenerateTerrain()
        {
            Random rand = new Random();

            // Steps of 20 to 169 pixels; the first point is always at x=0.
            for (int x = 0; x < Width; x += rand.Next(150) + 20)
            {
                points.Add(new PointF(x, rand.Next(TotalHeight)));
            }

            // Up to four flat strips, each made by inserting a point 30 pixels right of a random
            // point at the same height, where it fits before the next point.
            int n = rand.Next(3) + 2;
            for (int i = 0; i < n; i++)
            {
                var randomPointIndex = rand.Next(points.Count);
                float stripEndX = points[randomPointIndex].X + landingStripWidth;
                float nextX = randomPointIndex + 1 < points.Count ? points[randomPointIndex + 1].X : Width;
                if (stripEndX > nextX)
                {
                    continue;
                }
                points.Insert(
                    randomPointIndex + 1,
                    new PointF(stripEndX, points[randomPointIndex].Y));
            }

            // The closing point puts the terrain at the full Width.
            points.Add(new PointF(Width, rand.Next(TotalHeight)));

            // Move points down so they are anchored in the bottom of the Window
            var minH = points.Min(p => p.Y);
            // Height becomes screen Y: with minH 10, Y=60 maps to 480-50 = 430, and the lowest
            // point sits at ScreenHeight.
            for (int i = 0; i < points.Count; i++)
            {
                points[i] = new PointF(points[i].X, ScreenHeight - (points[i].Y - minH));
            }
        }
    }
}
