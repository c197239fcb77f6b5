/*
 * Loads one instance of each IEasterEgg type that Reflection.AssemblyHelper.GetAllTypes reports,
 * and selects an egg when Ctrl+Alt plus a three-key sequence matches the egg's Key. Two eggs are
 * defined here, and each covers a form's single top-level control with a picture box. TorchLight
 * shows a screenshot that is black except for a soft circle under the mouse; a click switches the
 * wheel between resizing that circle and zooming the image. BasicSnake runs a snake game:
 * SnakePictureBox forwards timer ticks, keys and paints to SnakeManager, which moves the Snake,
 * checks walls, self-collision and Food, and raises OnRestart to stop the timer. The Shuffle
 * region holds Bezier sampling from random control points and an array shuffle.
 */
using TelneRel.ScreenCapture;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.ServiceModel;

namespace TelneRel.EasterEgg
{
	#region EasterEggs
	/// <summary>
	/// Holds one instance per discovered egg type and a rolling buffer of keys typed with Ctrl and
	/// Alt held; disposing it disposes the listed eggs and then CurrentEgg.
	/// </summary>
	public class EasterEgg : IDisposable
	{
		/// <summary>
		/// Set only by KeyDown: the egg whose Key equals the last three buffered characters, or
		/// null after a miss.
		/// </summary>
		public IEasterEgg CurrentEgg { get; private set; }
		string keyEgg = string.Empty;
		List<IEasterEgg> eggs = null;

		public EasterEgg()
		{
			InitializeEggs();
		}
		~EasterEgg()
		{
			// The eggs own controls that belong to the UI thread, so they are not disposed here.
		}

		/// <summary>
		/// A failure on one type is written to the console and the loop moves on, so one broken egg
		/// leaves the others loaded; if the helper returns null the list stays empty and KeyDown
		/// ignores every key.
		/// </summary>
		private void InitializeEggs()
		{
			eggs = new List<IEasterEgg>();
			var lst = Reflection.AssemblyHelper.GetAllTypes<IEasterEgg>();
			if (lst == null) return;
			foreach (Type objToSearch in lst)
			{
				if (objToSearch == null) continue;
				try
				{
					GetEasterEgg(objToSearch);
				}
				catch (Exception ex)
				{
					Console.WriteLine("Loading interface from " + objToSearch.FullName + " error: " + ex.Message);
				}
			}
		}
		private void GetEasterEgg(Type tToCheck)
		{
			if (eggs == null) return;
			if (tToCheck == null) return;
			// Activator cannot build abstract types or interfaces, so they are skipped up front; a
			// type without a public parameterless constructor throws in CreateInstance and is
			// reported and skipped.
			if (tToCheck.IsAbstract || tToCheck.IsInterface) return;
			// Can be generate
			IEasterEgg newEgg = null;
			// Create instance of this type
			try
			{
				newEgg = (IEasterEgg)Activator.CreateInstance(tToCheck);
			}
			catch (Exception e)
			{
				Console.WriteLine("Easter egg interface error: " + e.Message);
				return;
			}
			// Check if exists
			bool bAlreadyExists = false;
			// Duplicates are found by exact runtime type, so a type reported twice yields one
			// instance while a subclass still gets its own entry.
			foreach (IEasterEgg fu in eggs)
			{
				if (fu == null) return;
				if (fu.GetType().Equals(newEgg.GetType()))
				{
					bAlreadyExists = true;
					break;
				}
			}
			if (bAlreadyExists) return;
			// Add this implementation to the list
			eggs.Add(newEgg);
		}

		/// <summary>
		/// Eggs are removed from the front of the list before being disposed, and the loop stops at
		/// the first null entry. CurrentEgg is normally one of the listed instances, so it gets a
		/// second Dispose call; both eggs here return early once their picture box is null, so that
		/// call does nothing.
		/// </summary>
		public void Dispose()
		{
			if (eggs != null)
			{
				while (eggs.Count > 0)
				{
					IEasterEgg an = eggs[0];
					if (an == null)
					{
						break;
					}
					eggs.RemoveAt(0);
					an.Dispose();
					an = null;
				}
				eggs.Clear();
				eggs = null;
			}
			if (CurrentEgg != null)
				CurrentEgg.Dispose();
			CurrentEgg = null;
		}

		/// <summary>
		/// Only keys pressed with both Ctrl and Alt count. The key code is cast to a character, so
		/// Ctrl+Alt+1 three times gives "111" (Keys.D1 is 49, the code of '1') and selects the egg
		/// whose Key is "111". Once three characters are buffered, every further key repeats the
		/// search, and a miss sets CurrentEgg back to null.
		/// </summary>
		internal void KeyDown(KeyEventArgs e)
		{
			if (eggs == null) return;
			if (eggs.Count == 0) return;
			if (!e.Control) return;
			if (!e.Alt) return;
			keyEgg += ((char)e.KeyCode).ToString();
			if (keyEgg.Length < 3)
			{
				return;
			}
			// Keeps only the last three characters: after keys 2, 1, 1, 1 the buffer "2111"
			// becomes "111".
			keyEgg = keyEgg.Substring(keyEgg.Length - 3);
			CurrentEgg = eggs.Find((x) => string.Compare(x.Key, keyEgg) == 0);
			if (CurrentEgg != null)
				keyEgg = string.Empty;
		}
	}
	#endregion

	#region TorchLight
	namespace TorchLight
	{
		/// <summary>
		/// Egg selected by "222"; it hides the control's children behind a TorchLightPictureBox
		/// showing a capture of the control.
		/// </summary>
		class TorchLight : IEasterEgg
		{
			private TorchLightPictureBox picEasterEgg;
			public event RefreshRequest OnRefreshRequest;
			public string Key { get { return key; } } string key = "222";

			public TorchLight()
			{

			}

			/// <summary>
			/// Works only on a form with exactly one top-level control, otherwise it returns false
			/// and changes nothing. The control is captured before its children are hidden, so the
			/// image shows the window as it looked, and the box is sized to the control and placed
			/// at its origin.
			/// </summary>
			public bool Initialize(Form form)
			{
				bool bResult = false;
				if (form == null) return bResult;
				if (form.Controls == null) return bResult;
				if (form.Controls.Count != 1) return bResult;
				Control control = form.Controls[0];

				if (control == null) return bResult;
				if (control.Controls == null) return bResult;

				var capture = ScreenCapture.ScreenCapture.CaptureWindow(control.Handle);
				foreach (Control loopControls in control.Controls)
					loopControls.Visible = false;
				picEasterEgg = new TorchLightPictureBox();
				picEasterEgg.BackColor = Color.Transparent;
				picEasterEgg.Location = new Point(0, 0);
				picEasterEgg.Name = "picEasterEgg";
				picEasterEgg.Size = new Size(control.Width, control.Height);
				picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
				picEasterEgg.TabIndex = 19;
				picEasterEgg.TabStop = false;
				picEasterEgg.Image = capture;
				picEasterEgg.Visible = true;
				control.Controls.Add(picEasterEgg);
				capture = null;
				bResult = true;
				return bResult;

			}

			public void Dispose()
			{
				if (picEasterEgg == null) return;
				picEasterEgg.Dispose();
				picEasterEgg = null;
			}
		}

		/// <summary>
		/// Draws the captured image with everything outside a soft-edged circle around the mouse
		/// filled black. A click switches the wheel between spotlight size (Focus) and
		/// magnification (Zoom).
		/// </summary>
		class TorchLightPictureBox : PictureBox
		{
			enum EnumType
			{
				Focus,
				Zoom
			}

			Point location = Point.Empty;
			Size size = Size.Empty;
			bool enter = false;
			/// <summary>
			/// Divisor of the control width that gives the spotlight diameter, kept between 1 and
			/// 12 by OnMouseWheel.
			/// </summary>
			int light = 4;
			/// <summary>
			/// Magnification factor, kept between 1 and 5 in steps of 0.1; at 1 the base PictureBox
			/// paints the image itself.
			/// </summary>
			double zoom = 1f;
			EnumType type = EnumType.Focus;

			public TorchLightPictureBox()
			{
				this.DoubleBuffered = true;
				type = EnumType.Focus;
				zoom = 1f;
				ResizeLight();
			}

			/// <summary>
			/// Returns a new bitmap owned by the caller; OnPaint disposes it after drawing.
			/// </summary>
			System.Drawing.Bitmap ResizeImage(System.Drawing.Image image, int width, int height)
			{
				var destImage = new System.Drawing.Bitmap(width, height);
				destImage.SetResolution(image.HorizontalResolution, image.VerticalResolution);
				using (var graphics = System.Drawing.Graphics.FromImage(destImage))
				{
					graphics.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
					graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
					graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
					graphics.DrawImage(image, 0, 0, destImage.Width, destImage.Height);
				}
				return destImage;
			}
			/// <summary>
			/// The spotlight's bounding box is a square of side Width / light: a width of 800 with
			/// light 4 gives 200 by 200, and one wheel step up (light 5) shrinks it to 160. Height
			/// plays no part.
			/// </summary>
			void ResizeLight()
			{
				size = new Size(Width / light, Width / light);
			}
			/// <summary>
			/// Hides the system cursor so only the spotlight marks the mouse, and takes focus so
			/// wheel events reach this control.
			/// </summary>
			protected override void OnMouseEnter(EventArgs e)
			{
				Cursor.Hide();
				enter = true;
				base.OnMouseEnter(e);
				Focus();
				Invalidate();
			}
			/// <summary>
			/// Clearing enter makes the next paint fill the whole area black.
			/// </summary>
			protected override void OnMouseLeave(EventArgs e)
			{
				Cursor.Show();
				enter = false;
				base.OnMouseLeave(e);
				Invalidate();
			}
			protected override void OnMouseClick(MouseEventArgs e)
			{
				if (type == EnumType.Focus)
					type = EnumType.Zoom;
				else if (type == EnumType.Zoom)
					type = EnumType.Focus;
				base.OnMouseClick(e);
			}
			/// <summary>
			/// A positive Delta raises light, which shrinks the circle, or raises zoom by 0.1,
			/// depending on the mode; both values are clamped before the repaint.
			/// </summary>
			protected override void OnMouseWheel(MouseEventArgs e)
			{
				if (type == EnumType.Focus)
				{
					if (e.Delta > 0)
						light++;
					else
						light--;
					if (light < 1) light = 1;
					if (light > 12) light = 12;
					ResizeLight();
				}
				else if (type == EnumType.Zoom)
				{
					if (e.Delta > 0)
						zoom += 0.1;
					else
						zoom -= 0.1;
					if (zoom < 1f) zoom = 1f;
					if (zoom > 5f) zoom = 5f;
				}
				base.OnMouseWheel(e);
				Invalidate();
			}
			protected override void OnMouseMove(MouseEventArgs e)
			{
				location = e.Location;
				base.OnMouseMove(e);
				Invalidate();
			}
			protected override void OnResize(EventArgs e)
			{
				ResizeLight();
				base.OnResize(e);
			}

			/// <summary>
			/// At zoom 1 the base class paints the stretched image; above 1 the base paint is
			/// skipped and a scaled copy is drawn in its place.
			/// </summary>
			protected override void OnPaint(PaintEventArgs pe)
			{
				if (DesignMode)
				{
					base.OnPaint(pe);
					return;
				}
				if (zoom <= 1) base.OnPaint(pe);
				if (Image != null)
				{
					var img = Image as System.Drawing.Bitmap;
					var imgOriginal = (img.Clone() as System.Drawing.Image);
					if (zoom > 1)
					{
						imgOriginal.Dispose();
						imgOriginal = ResizeImage(img, (int)(img.Width * zoom), (int)(img.Height * zoom));
						// The offset keeps the pixel under the mouse fixed: for an 800-pixel-wide
						// image at zoom 2 (1600 wide) and mouse X 400, w = (800 - 1600) * 400 /
						// 800 = -400, so source pixel 400, at 800 in the copy, lands at X 400.
						int w = 0;
						if (img.Width > 0)
							w = ((img.Width - imgOriginal.Width) * location.X) / img.Width;
						int h = 0;
						if (img.Height > 0)
							h = ((img.Height - imgOriginal.Height) * location.Y) / img.Height;
						pe.Graphics.DrawImage(imgOriginal, w, h);
					}
					pe.Graphics.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceOver;
					using (var path = new System.Drawing.Drawing2D.GraphicsPath())
					{
						path.AddEllipse(location.X - size.Width / 2, location.Y - size.Height / 2, size.Width, size.Height);
						// The gradient runs from transparent at the centre to black at the edge,
						// which gives the circle a fading rim.
						using (var brush = new System.Drawing.Drawing2D.PathGradientBrush(path))
						{
							brush.CenterColor = System.Drawing.Color.Transparent;
							brush.SurroundColors = new Color[] { System.Drawing.Color.Black };
							if (enter)
								pe.Graphics.FillEllipse(brush, location.X - size.Width / 2, location.Y - size.Height / 2, size.Width, size.Height);
							// The region starts as Bounds and loses the circle while the mouse is
							// inside, so everything else is blacked out; with the mouse outside,
							// all of it is black. Bounds is in parent coordinates, which match the
							// box's own while it sits at (0, 0) as Initialize places it.
							using (System.Drawing.Region region = new System.Drawing.Region(Bounds))
							{
								if (enter)
									region.Exclude(path);
								using (var b = new System.Drawing.SolidBrush(System.Drawing.Color.Black))
								{
									pe.Graphics.FillRegion(b, region);
								}
							}
						}
					}
					imgOriginal.Dispose();
					imgOriginal = null;
					img = null;
				}
			}
		}
	}
	#endregion

	#region Snake
	namespace Snake
	{
		/// <summary>
		/// Egg selected by "111"; it covers the control with a SnakePictureBox and feeds it the
		/// form's key presses.
		/// </summary>
		public class BasicSnake : IEasterEgg
		{
			#region Fields (2)

			private SnakePictureBox picEasterEgg;
			public string Key { get { return key; } } string key = "111";

			#endregion Fields
			#region Events (1)

			public event RefreshRequest OnRefreshRequest;

			#endregion Events
			#region Methods (2)

			// Public Methods (2)

			public bool Initialize(Form form)
			{
				// Same preconditions as TorchLight: exactly one top-level control, whose children
				// are hidden and covered by a full-size box showing a capture of it.
				bool bResult = false;
				if (form == null) return bResult;
				if (form.Controls == null) return bResult;
				if (form.Controls.Count != 1) return bResult;
				Control control = form.Controls[0];

				if (control == null) return bResult;
				if (control.Controls == null) return bResult;

				foreach (Control loopControls in control.Controls)
					loopControls.Visible = false;
				picEasterEgg = new SnakePictureBox();
				picEasterEgg.BackColor = Color.Transparent;
				picEasterEgg.Location = new Point(0, 0);
				picEasterEgg.Name = "picEasterEgg";
				picEasterEgg.Size = new Size(control.Width, control.Height);
				picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
				picEasterEgg.TabIndex = 19;
				picEasterEgg.TabStop = false;
				picEasterEgg.Image = ScreenCapture.ScreenCapture.CaptureWindow(control.Handle, 0.3f);
				picEasterEgg.Visible = true;
				control.Controls.Add(picEasterEgg);

				// KeyPreview lets the form see keys before the focused child. The handler forwards
				// them only while picEasterEgg is set, so after Dispose clears it the handler,
				// still attached, does nothing.
				form.KeyPreview = true;
				form.KeyDown += new KeyEventHandler((s, e) =>
				{
					if (picEasterEgg != null)
						picEasterEgg.PlayerKeyDown(e.KeyData);
				});
				bResult = true;
				return bResult;
			}
			public void Dispose()
			{
				if (picEasterEgg == null) return;
				picEasterEgg.Dispose();
				picEasterEgg = null;
			}

			#endregion Methods
		}
		/// <summary>
		/// A 10 by 10 square placed on a random cell of the Block grid; Area is what the game tests
		/// for eating.
		/// </summary>
		class Food : IDisposable
		{
			int x;
			int y;
			int width;
			int height;

			public Rectangle Area { get; set; }
			SolidBrush brush;
			public Rectangle Bounds { get; set; }

			public Food(Random randFood, Rectangle b)
			{
				brush = new SolidBrush(Color.Black);

				SetLocation(randFood, b);

				width = 10;
				height = 10;

				Area = new Rectangle(x, y, width, height);
			}

			/// <summary>
			/// Picks a grid cell: with Bounds 100 by 100 and Block 10 there are 10 columns and 10
			/// rows, so x and y are each one of 0, 10, ..., 90. A side shorter than Block gives
			/// zero cells, and Random.Next(0, 0) returns 0. Area takes the new position only on the
			/// next DrawFood.
			/// </summary>
			public void SetLocation(Random randFood, Rectangle b)
			{
				if (randFood == null) return;
				Bounds = b;
				int lengthX = Bounds.Width / SnakeManager.Block;
				int lengthY = Bounds.Height / SnakeManager.Block;
				x = randFood.Next(0, lengthX) * SnakeManager.Block;
				y = randFood.Next(0, lengthY) * SnakeManager.Block;
			}

			public void DrawFood(Graphics paper)
			{
				if (paper == null) return;
				Area = new Rectangle(x, y, Area.Width, Area.Height);
				paper.FillRectangle(brush, Area);
			}

			public void Dispose()
			{
				if (brush != null)
					brush.Dispose();
				brush = null;
			}
		}
		/// <summary>
		/// Segments are Rectangles with the head at index 0; Direction uses AnchorStyles as up,
		/// down, left and right, with None meaning not yet started.
		/// </summary>
		class Snake : IDisposable
		{
			private Rectangle[] snakeRec;
			public Rectangle[] SnakeRec { get { return snakeRec; } }
			public Rectangle Head
			{
				get
				{
					if (snakeRec == null) return Rectangle.Empty;
					if (snakeRec.Length == 0) return Rectangle.Empty;
					return snakeRec[0];
				}
			}
			public AnchorStyles Direction { get; set; }

			SolidBrush brush;
			int x;
			int y;
			int width;
			int height;


			/// <summary>
			/// Starts with three 10 by 10 segments in a row at y 0: head at x 20, then 10, then 0.
			/// </summary>
			public Snake()
			{
				snakeRec = new Rectangle[3];
				brush = new SolidBrush(Color.Black);
				Direction = AnchorStyles.None;

				x = 20;
				y = 0;
				width = 10;
				height = 10;

				for (int i = 0; i < snakeRec.Length; i++)
				{
					snakeRec[i] = new Rectangle(x, y, width, height);
					x -= 10;
				}
			}

			public void DrawSnake(Graphics paper)
			{
				if (snakeRec == null) return;
				foreach (Rectangle item in snakeRec)
				{
					paper.FillRectangle(brush, item);
				}
			}
			/// <summary>
			/// Unlike the overload that draws, this one shifts each segment into the place of the
			/// one ahead of it, tail first, leaving the head duplicated at index 1 until Move
			/// offsets index 0.
			/// </summary>
			public void DrawSnake()
			{
				if (snakeRec == null) return;
				for (int i = snakeRec.Length - 1; i > 0; i--)
				{
					snakeRec[i] = snakeRec[i - 1];
				}
			}

			/// <summary>
			/// Each step is a shift followed by a 10-pixel head move, so with the head at (20, 0)
			/// moving Right the segment x values go from 20, 10, 0 to 30, 20, 10.
			/// </summary>
			public void Move()
			{
				if (Direction == AnchorStyles.None) return;
				if (snakeRec == null) return;
				if (snakeRec.Length == 0) return;
				if (Direction == AnchorStyles.Bottom)
				{
					DrawSnake();
					snakeRec[0].Y += 10;
				}
				else if (Direction == AnchorStyles.Top)
				{
					DrawSnake();
					snakeRec[0].Y -= 10;
				}
				else if (Direction == AnchorStyles.Left)
				{
					DrawSnake();
					snakeRec[0].X -= 10;
				}
				else if (Direction == AnchorStyles.Right)
				{
					DrawSnake();
					snakeRec[0].X += 10;
				}
			}
			/// <summary>
			/// The new segment copies the tail's position; on the next Move the old tail shifts
			/// forward and the new one stays, so the body lengthens by one.
			/// </summary>
			public void GrowSnake()
			{
				if (snakeRec == null) return;
				List<Rectangle> pieces = snakeRec.ToList();
				pieces.Add(new Rectangle(snakeRec[snakeRec.Length - 1].X, snakeRec[snakeRec.Length - 1].Y, width, height));
				snakeRec = pieces.ToArray();
				pieces = null;
			}

			public void Dispose()
			{
				if (brush != null)
					brush.Dispose();
				brush = null;
			}
		}
		/// <summary>
		/// Game state: snake, food, score and two labels. The owner calls Timer on each tick,
		/// KeyDown on each key and Draw on each paint; OnRestart reports that a collision reset the
		/// game.
		/// </summary>
		class SnakeManager : IDisposable
		{
			public delegate void OnRestartCallback();
			public event OnRestartCallback OnRestart;

			/// <summary>
			/// Grid step in pixels for food placement; it matches the 10-pixel segment size and
			/// step hardcoded in Snake.
			/// </summary>
			public const int Block = 10;

			string PaintLabel = "Press SPACE BAR to begin";
			/// <summary>
			/// Composite format string filled with Score in Draw; it stays empty until Space is
			/// pressed, which keeps the score hidden.
			/// </summary>
			string ScoreLabel = string.Empty;
			public int Score { get; set; }
			Random randFood = null;
			Graphics paper = null;
			Snake snakes = null;
			Food food = null;
			public Rectangle Bounds { get; set; }
			public Font Font { get; set; }

			public SnakeManager()
			{
				Score = 0;
				randFood = new Random();
				snakes = new Snake();
				Bounds = new Rectangle(0, 0, 100, 100);
				// The first food is placed inside the 100 by 100 bounds set just above, and it
				// keeps that spot until eaten, even after the owner assigns new Bounds.
				food = new Food(randFood, Bounds);
				PaintLabel = "Press SPACE BAR to begin";
				ScoreLabel = string.Empty;
				Font = new Font(FontFamily.GenericSansSerif, 16f);
			}

			/// <summary>
			/// The Graphics is held in paper only for this call and cleared at the end, because it
			/// belongs to the paint event. Labels are drawn first and the food and snake on top.
			/// </summary>
			public void Draw(Graphics graphics)
			{
				paper = graphics;
				if (paper == null) return;

				if (!string.IsNullOrEmpty(PaintLabel))
				{
					using (var sf = new StringFormat())
					{
						sf.Alignment = StringAlignment.Center;
						sf.LineAlignment = StringAlignment.Center;
						using (SolidBrush sb = new SolidBrush(Color.Black))
						{
							paper.DrawString(PaintLabel, Font, sb, Bounds, sf);
						}
					}
				}

				if (!string.IsNullOrEmpty(ScoreLabel))
				{
					using (var sf = new StringFormat())
					{
						sf.Alignment = StringAlignment.Far;
						sf.LineAlignment = StringAlignment.Near;
						using (SolidBrush sb = new SolidBrush(Color.Black))
						{
							paper.DrawString(string.Format(ScoreLabel, Score), Font, sb, Bounds, sf);
						}
					}
				}

				if (food != null)
					food.DrawFood(paper);
				if (snakes != null)
					snakes.DrawSnake(paper);

				paper = null;
			}

			/// <summary>
			/// Space swaps the start prompt for the score and sets a direction only if none is set,
			/// so during play it does nothing more. An arrow that would reverse the snake into
			/// itself, such as Left while moving Right, is ignored.
			/// </summary>
			public void KeyDown(Keys k)
			{
				if (k == Keys.Space)
				{
					ScoreLabel = "SCORE: {0}";
					PaintLabel = string.Empty;
				}
				if (snakes == null) return;
				if (k == Keys.Space)
				{
					if (snakes.Direction == AnchorStyles.None)
						snakes.Direction = AnchorStyles.Right;
				}
				else if (k == Keys.Down && snakes.Direction != AnchorStyles.Top)
				{
					snakes.Direction = AnchorStyles.Bottom;
				}
				else if (k == Keys.Up && snakes.Direction != AnchorStyles.Bottom)
				{
					snakes.Direction = AnchorStyles.Top;
				}
				else if (k == Keys.Left && snakes.Direction != AnchorStyles.Right)
				{
					snakes.Direction = AnchorStyles.Left;
				}
				else if (k == Keys.Right && snakes.Direction != AnchorStyles.Left)
				{
					snakes.Direction = AnchorStyles.Right;
				}
			}

			/// <summary>
			/// One step: move, test walls and self-collision, then test food. Every segment is
			/// checked against the food, not just the head; each hit adds a point, grows the snake
			/// and moves the food.
			/// </summary>
			public void Timer()
			{
				if (snakes == null) return;
				if (snakes.SnakeRec == null) return;
				if (food == null) return;
				snakes.Move();
				CheckCollision();
				for (int i = 0; i < snakes.SnakeRec.Length; i++)
				{
					if (snakes.SnakeRec[i].IntersectsWith(food.Area))
					{
						Score += 1;
						snakes.GrowSnake();
						food.SetLocation(randFood, Bounds);
					}
				}
			}

			public void Dispose()
			{
				if (paper != null)
					paper.Dispose();
				paper = null;
				if (snakes != null)
					snakes.Dispose();
				snakes = null;
				if (food != null)
					food.Dispose();
				food = null;
				if (Font != null)
					Font.Dispose();
				Font = null;
			}
			/// <summary>
			/// Segments from index 1 on are compared with the head. The wall test compares the
			/// head's top-left corner with Bounds.Width and Height, so in a box 300 wide the head
			/// may sit at x 300, x 310 restarts, and x -10 on the left restarts at once.
			/// </summary>
			private void CheckCollision()
			{
				if (snakes == null) return;
				if (snakes.SnakeRec == null) return;

				for (int i = 1; i < snakes.SnakeRec.Length; i++)
				{
					if (snakes.Head.IntersectsWith(snakes.SnakeRec[i]))
					{
						Restart();
					}
				}

				if (snakes.Head.X < Bounds.X || snakes.Head.X > Bounds.Width)
				{
					Restart();
				}

				if (snakes.Head.Y < Bounds.Y || snakes.Head.Y > Bounds.Height)
				{
					Restart();
				}
			}
			/// <summary>
			/// Replaces the snake with a fresh three-segment one, clears the score and shows the
			/// start prompt again; the food stays where it was.
			/// </summary>
			private void Restart()
			{
				Score = 0;
				snakes = new Snake();
				ScoreLabel = string.Empty;
				PaintLabel = "Press SPACE BAR to begin";
				if (OnRestart != null)
					OnRestart();
			}
		}
		/// <summary>
		/// Owns the timer and the manager. The timer is off until Space and is stopped again by
		/// OnRestart, so each new game waits for Space.
		/// </summary>
		class SnakePictureBox : PictureBox
		{
			System.Windows.Forms.Timer timer;
			SnakeManager manager;

			public SnakePictureBox()
			{
				DoubleBuffered = true;
				manager = new SnakeManager();
				manager.OnRestart += new SnakeManager.OnRestartCallback(Snake_OnRestart);
				manager.Bounds = this.Bounds;
				timer = new System.Windows.Forms.Timer();
				// About ten frames per second, with each tick moving the snake one 10-pixel step.
				timer.Interval = 101;
				timer.Tick += new EventHandler((s, a) => UpdateFrame());
			}

			public void PlayerKeyDown(Keys e)
			{
				if (e == Keys.Space) timer.Enabled = true;
				if (manager != null)
					manager.KeyDown(e);
			}

			/// <summary>
			/// Stops the game loop and repaints so the reset snake and the start prompt appear.
			/// </summary>
			void Snake_OnRestart()
			{
				timer.Enabled = false;
				Invalidate();
			}

			void UpdateFrame()
			{
				if (manager == null) return;
				if (!DesignMode)
				{
					manager.Timer();
					Invalidate();
				}
			}
			protected override void OnPaint(PaintEventArgs pe)
			{
				base.OnPaint(pe);
				if (manager != null)
					manager.Draw(pe.Graphics);
			}
			/// <summary>
			/// The timer is disabled before the manager is disposed, so no further tick reaches it.
			/// </summary>
			protected override void Dispose(bool disposing)
			{
				if (timer != null)
				{
					timer.Enabled = false;
					timer.Tick -= new EventHandler((s, a) => UpdateFrame());
					timer.Dispose();
					timer = null;
				}
				if (manager != null)
				{
					manager.OnRestart -= new SnakeManager.OnRestartCallback(Snake_OnRestart);
					manager.Dispose();
				}
				manager = null;
				base.Dispose(disposing);
			}
			/// <summary>
			/// Keeps the manager's bounds equal to the box, since the wall tests and food placement
			/// read them.
			/// </summary>
			protected override void OnResize(EventArgs e)
			{
				base.OnResize(e);
				if (manager != null)
					manager.Bounds = this.Bounds;
			}
		}
	}
	#endregion

	#region Shuffle
	namespace Shuffle
	{
		/// <summary>
		/// Ties a Control to its starting location and a buffer of kLen (200) points.
		/// </summary>
		class Bezier
		{
			public Point OriginalLocation { get; set; }
			public Control Control { get; set; }
			public Point[] Points { get; set; }
			public const int kLen = 200;
			public Bezier()
			{
				Points = new Point[kLen];
				OriginalLocation = Point.Empty;
			}
		}
		class BezierCurve
		{
			/*
				* Computes a BezierCurve given a number of control points describing the curve
				*
				* The describing control points are in the array B (cpts long).
				* The BezierCurve is returned in the array P (2xnpts long)
				* A point is described in x, y space in consecutive P array locations,
				* that is [x0,y0], [x1,y1] ... [xnpts-1,ynpts-1]
				*
			*/

			double[] FactorialLookup;

			/// <summary>
			/// Control points from the last random Bezier2D call, stored as x, y pairs that begin
			/// with pFirst.
			/// </summary>
			private double[] _randFactory = null;
			public double[] RandomFactory { get { return _randFactory; } }

			public BezierCurve()
			{
				CreateFactorialTable();
			}
			/// <summary>
			/// Reads from the table so values up to 32! stay within double range; n outside 0 to 32
			/// throws, which caps a curve at 33 control points.
			/// </summary>
			private double factorial(int n)
			{
				if (n < 0)
				{
					throw new Exception("n is less than 0");
				}

				if (n > 32)
				{
					throw new Exception("n is greater than 32");
				}

				/* returns floating point arithmetic to avoid overflow errors */
				return FactorialLookup[n];
			}
			/// <summary>
			/// f[n] holds n! for n from 0 to 32.
			/// </summary>
			private void CreateFactorialTable()
			{
				double[] f = new double[33];
				f[0] = 1.0;
				f[1] = 1.0;
				f[2] = 2.0;
				f[3] = 6.0;
				f[4] = 24.0;
				f[5] = 120.0;
				f[6] = 720.0;
				f[7] = 5040.0;
				f[8] = 40320.0;
				f[9] = 362880.0;
				f[10] = 3628800.0;
				f[11] = 39916800.0;
				f[12] = 479001600.0;
				f[13] = 6227020800.0;
				f[14] = 87178291200.0;
				f[15] = 1307674368000.0;
				f[16] = 20922789888000.0;
				f[17] = 355687428096000.0;
				f[18] = 6402373705728000.0;
				f[19] = 121645100408832000.0;
				f[20] = 2432902008176640000.0;
				f[21] = 51090942171709440000.0;
				f[22] = 1124000727777607680000.0;
				f[23] = 25852016738884976640000.0;
				f[24] = 620448401733239439360000.0;
				f[25] = 15511210043330985984000000.0;
				f[26] = 403291461126605635584000000.0;
				f[27] = 10888869450418352160768000000.0;
				f[28] = 304888344611713860501504000000.0;
				f[29] = 8841761993739701954543616000000.0;
				f[30] = 265252859812191058636308480000000.0;
				f[31] = 8222838654177922817725562880000000.0;
				f[32] = 263130836933693530167218012160000000.0;
				FactorialLookup = f;
			}
			/// <summary>
			/// Binomial coefficient n! / (i! (n - i)!); Ni(3, 1) = 6 / (1 * 2) = 3.
			/// </summary>
			private double Ni(int n, int i)
			{
				double ni;
				double a1 = factorial(n);
				double a2 = factorial(i);
				double a3 = factorial(n - i);
				ni = a1 / (a2 * a3);
				return ni;
			}
			/// <summary>
			/// Basis C(n, i) t^i (1 - t)^(n - i), with the two endpoint cases setting the power to
			/// 1 directly. For n 2, i 1 and t 0.5: 2 * 0.5 * 0.5 = 0.5.
			/// </summary>
			private double Bernstein(int n, int i, double t)
			{
				double basis;
				double ti;       /* this exists explicitly to enable vb2c translation */
				double tmp;    /* this exists explicitly to enable vb2c translation */

				if (t == 0.0 && i == 0)
					ti = 1.0;
				else
					ti = System.Math.Pow(t, i);

				if (n == i && t == 1.0)
					tmp = 1.0;
				else
					tmp = System.Math.Pow((1.0 - t), (n - i));

				basis = Ni(n, i) * ti * tmp;
				return basis;
			}
			/// <summary>
			/// Random.Next excludes its upper bound, so coordinates lie in [pMin, pMax) and pMin
			/// must not exceed pMax on either axis. Each call seeds a new Random from the current
			/// millisecond, and the one-millisecond sleep moves the clock on before the next seed.
			/// </summary>
			private double[] RandomizeValue(Point pMin, Point pMax)
			{
				double[] vertex = new double[2];
				Random rnd = new Random(DateTime.Now.Millisecond);
				vertex.SetValue(rnd.Next(pMin.X, pMax.X), 0);
				vertex.SetValue(rnd.Next(pMin.Y, pMax.Y), 1);
				System.Threading.Thread.Sleep(1);
				rnd = null;
				return vertex;
			}
			/// <summary>
			/// Fills iLen doubles as x, y pairs, so iLen must be even; an odd length makes the last
			/// pair write past the end.
			/// </summary>
			private double[] GetRandomPoint(int iLen, Point pMin, Point pMax)
			{
				double[] random = new double[iLen];

				for (int i = 0; i < iLen; i += 2)
				{
					Random rnd = new Random(DateTime.Now.Millisecond);
					random.SetValue(rnd.Next(pMin.X, pMax.X), i);
					random.SetValue(rnd.Next(pMin.Y, pMax.Y), i + 1);
					System.Threading.Thread.Sleep(1);
					rnd = null;
				}
				return random;
			}
			/// <summary>
			/// Starts with pFirst and appends one random point per two units of iLen, rounding up:
			/// iLen 4 gives two random points, so three control points in six doubles.
			/// </summary>
			private double[] GetRandomPoint(Point pFirst, int iLen, Point pMin, Point pMax)
			{
				List<double> res = new List<double>();
				res.Add(pFirst.X);
				res.Add(pFirst.Y);
				for (int i = 0; i < iLen; i += 2)
				{
					res.AddRange(RandomizeValue(pMin, pMax));
				}
				return res.ToArray();
			}
			/// <summary>
			/// p needs 2 * cpts entries. step = 1 / (cpts - 1), so cpts 3 samples t = 0, 0.5 and 1.
			/// t is snapped to 1 when rounding leaves it within 5e-6, so the last sample equals the
			/// last control point.
			/// </summary>
			public void Bezier2D(double[] b, int cpts, double[] p)
			{
				int npts = b.Length / 2;        /* b [ control points, dimension ] */
				int icount = 0;
				int i1;
				double t = 0.0;

				icount = 0;
				double step = (double)((double)1.0 / ((double)(cpts - 1)));
				for (int i = 0; i != cpts; i++)
				{
					if ((1.0 - t) < 5e-6)
						t = 1.0;
					i1 = 0;
					p[icount] = 0.0;
					p[icount + 1] = 0.0;
					for (int j = 0; j != npts; j++)
					{
						double basis = Bernstein(npts - 1, j, t);
						p[icount] = p[icount] + basis * (b[i1]);
						p[icount + 1] = p[icount + 1] + basis * (b[i1 + 1]);
						i1 = i1 + 2;
					}
					icount = icount + 2;
					t = t + step;
				}
			}
			/// <summary>
			/// Each sample is written at icount and again at p.Length - 1 - icount, and cpts must
			/// not exceed p.Length. With p.Length 200 and cpts 100, indices 0 to 99 run start to
			/// end and 100 to 199 run end to start, so the path returns to its first point.
			/// </summary>
			public void Bezier2D(double[] b, int cpts, Point[] p)
			{
				int npts = b.Length / 2;        /* b [ control points, dimension ] */
				int icount, i1;
				int i2 = p.Length;
				icount = 0;

				double t, step;
				t = 0.0f;
				step = (double)((double)1.0 / ((double)(cpts - 1)));
				for (int i = 0; i != cpts; i++)
				{
					if ((1.0 - t) < 5e-6)
						t = 1.0;
					i1 = 0;
					p[icount] = new Point(0, 0);
					double x = 0;
					double y = 0;
					for (int j = 0; j != npts; j++)
					{
						double basis = Bernstein(npts - 1, j, t);
						x += basis * (b[i1]);
						y += basis * (b[i1 + 1]);
						i1 = i1 + 2;
					}
					p[icount] = new Point(Convert.ToInt32(x), Convert.ToInt32(y));
					p[i2 - icount - 1] = new Point(Convert.ToInt32(x), Convert.ToInt32(y));
					icount = icount + 1;
					t = t + step;
				}
			}

			/// <summary>
			/// Random control points, beginning with pFirst, are saved in RandomFactory before
			/// sampling, so callers can read back the points that shaped the curve.
			/// </summary>
			public void Bezier2D(Point pFirst, int iPointLen, Point pMin, Point pMax, int cpts, double[] p)
			{
				_randFactory = GetRandomPoint(pFirst, iPointLen, pMin, pMax);
				Bezier2D(_randFactory, cpts, p);
			}
			public void Bezier2D(Point pFirst, int iPointLen, Point pMin, Point pMax, int cpts, Point[] p)
			{
				_randFactory = GetRandomPoint(pFirst, iPointLen, pMin, pMax);
				Bezier2D(_randFactory, cpts, p);
			}

			/// <summary>
			/// Each element gets a distinct random int key, redrawn on collision; SortedList keeps
			/// values in key order, so reading Values yields a random permutation. An empty array
			/// gives an empty result.
			/// </summary>
			public static T[] Shuffle<T>(T[] OriginalArray)
			{
				SortedList list = new SortedList();

				Random rnd = new Random(DateTime.UtcNow.Millisecond);
				for (int i = 0; i <= OriginalArray.GetUpperBound(0); i++)
				{
					Int32 ri = rnd.Next();
					while (list.ContainsKey(ri))
					{
						ri = rnd.Next();
					}
					list.Add(ri, OriginalArray[i]);
				}
				T[] RandomArray = new T[OriginalArray.Length];

				// Return randomized list
				list.Values.CopyTo(RandomArray, 0);
				return RandomArray;
			}
		}

	}

	#endregion
}
