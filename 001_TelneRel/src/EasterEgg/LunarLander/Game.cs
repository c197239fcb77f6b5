using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.LunarLander
{
    internal enum LanderState { Flying, Landed, Crashed }

    /// <summary>
    /// One descent over a new terrain: gravity pulls the lander down, Up fires the engine along the
    /// lander's axis while there is fuel, Left and Right turn it. Touching the ground upright and
    /// slowly on a flat strip lands it; anything else crashes it.
    /// </summary>
    internal class Game : IDisposable
    {
        public const int ScreenWidth = 640, ScreenHeight = 480;
        /// <summary>Pixels per second squared, and radians per second for the turns.</summary>
        private const double Gravity = 10, Thrust = 30, TurnRate = 2;
        /// <summary>The most a landing may have: vertical and sideways speed, and tilt in degrees.</summary>
        public const double SafeSpeed = 25, SafeSideSpeed = 12, SafeTilt = 10;
        private const int HalfWidth = 8, FootHeight = 10;

        private readonly HashSet<GameKeys> keys = new HashSet<GameKeys>();
        private Bitmap frame = new Bitmap(ScreenWidth, ScreenHeight);

        public Ground Ground { get; private set; }
        public PointF Position { get; set; }
        public double VelocityX { get; private set; }
        public double VelocityY { get; private set; }
        /// <summary>Radians away from upright, clockwise.</summary>
        public double Angle { get; private set; }
        public double Fuel { get; private set; }
        public LanderState State { get; private set; }

        public Game()
        {
            Ground = new Ground { Width = ScreenWidth, ScreenHeight = ScreenHeight, TotalHeight = 150 };
            Ground.GenerateTerrain();
            Position = new PointF(ScreenWidth / 2f, 40);
            Fuel = 100;
        }

        public void KeyDown(Keys key) { keys.Add(ToGameKey(key)); }

        public void KeyUp(Keys key) { keys.Remove(ToGameKey(key)); }

        public void Update(TimeSpan elapsed)
        {
            if (State != LanderState.Flying) return;
            double dt = elapsed.TotalSeconds;
            if (keys.Contains(GameKeys.Left)) Angle -= TurnRate * dt;
            if (keys.Contains(GameKeys.Right)) Angle += TurnRate * dt;
            Angle = MathFuncs.NormalizeAngle(Angle + Math.PI) - Math.PI;
            VelocityY += Gravity * dt;
            if (keys.Contains(GameKeys.Up) && Fuel > 0)
            {
                VelocityX += Math.Sin(Angle) * Thrust * dt;
                VelocityY -= Math.Cos(Angle) * Thrust * dt;
                Fuel = Math.Max(0, Fuel - 5 * dt);
            }
            float x = (float)(Position.X + VelocityX * dt), y = (float)(Position.Y + VelocityY * dt);
            // The sides wrap round.
            Position = new PointF((x + ScreenWidth) % ScreenWidth, Math.Max(0, y));

            double left = GroundAt(Position.X - HalfWidth), right = GroundAt(Position.X + HalfWidth);
            if (Position.Y + FootHeight < Math.Min(left, right)) return;
            bool upright = Math.Abs(MathFuncs.RadiansToDegrees(Angle)) <= SafeTilt;
            bool slow = VelocityY <= SafeSpeed && Math.Abs(VelocityX) <= SafeSideSpeed;
            State = IsFlat(Position.X - HalfWidth, Position.X + HalfWidth) && upright && slow ? LanderState.Landed : LanderState.Crashed;
            Position = new PointF(Position.X, (float)Math.Min(left, right) - FootHeight);
        }

        /// <summary>The frame: the terrain with its landing strips, the lander and its state.</summary>
        public Bitmap Draw()
        {
            using (Graphics g = Graphics.FromImage(frame))
            using (Font font = new Font(FontFamily.GenericMonospace, 12f, FontStyle.Bold))
            {
                g.Clear(Color.Black);
                g.DrawLines(Pens.White, Ground.points.ToArray());
                for (int i = 1; i < Ground.points.Count; i++)
                    if (Ground.points[i].Y == Ground.points[i - 1].Y)
                        using (Pen strip = new Pen(Color.LimeGreen, 3)) g.DrawLine(strip, Ground.points[i - 1], Ground.points[i]);

                g.TranslateTransform(Position.X, Position.Y);
                g.RotateTransform((float)MathFuncs.RadiansToDegrees(Angle));
                PointF[] hull = { new PointF(0, -12), new PointF(HalfWidth, FootHeight), new PointF(-HalfWidth, FootHeight) };
                g.FillPolygon(State == LanderState.Crashed ? Brushes.Red : Brushes.Silver, hull);
                if (State == LanderState.Flying && keys.Contains(GameKeys.Up) && Fuel > 0)
                    g.FillPolygon(Brushes.Orange, new[] { new PointF(-4, FootHeight), new PointF(4, FootHeight), new PointF(0, FootHeight + 10) });
                g.ResetTransform();

                string text = string.Format("FUEL {0,3:0}  SPEED {1,4:0} {2,4:0}", Fuel, VelocityX, VelocityY);
                if (State == LanderState.Landed) text += "\nTHE EAGLE HAS LANDED - ESC: new game";
                else if (State == LanderState.Crashed) text += "\nCRASHED - ESC: new game";
                g.DrawString(text, font, Brushes.White, 5, 5);
            }
            return frame;
        }

        public void Dispose()
        {
            if (frame != null) frame.Dispose();
            frame = null;
        }

        /// <summary>The terrain's height under x, between the points around it.</summary>
        private double GroundAt(double x)
        {
            List<PointF> p = Ground.points;
            for (int i = 1; i < p.Count; i++)
                if (x <= p[i].X)
                    return p[i].X == p[i - 1].X ? p[i].Y : p[i - 1].Y + (p[i].Y - p[i - 1].Y) * (x - p[i - 1].X) / (p[i].X - p[i - 1].X);
            return p[p.Count - 1].Y;
        }

        /// <summary>Whether one flat piece of terrain runs under the whole span.</summary>
        private bool IsFlat(double from, double to)
        {
            List<PointF> p = Ground.points;
            for (int i = 1; i < p.Count; i++)
                if (p[i].Y == p[i - 1].Y && p[i - 1].X <= from && to <= p[i].X) return true;
            return false;
        }

        private static GameKeys ToGameKey(Keys key)
        {
            switch (key & Keys.KeyCode)
            {
                case Keys.Up: return GameKeys.Up;
                case Keys.Down: return GameKeys.Down;
                case Keys.Left: return GameKeys.Left;
                case Keys.Right: return GameKeys.Right;
                case Keys.Space: return GameKeys.Space;
                case Keys.X: return GameKeys.X;
            }
            return GameKeys.Unknown;
        }
    }
}
