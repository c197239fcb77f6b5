/*
 * Replaces a form's single container content with a Wordle-style word game drawn on a picture box.
 * Wordle.Initialize hides the container's existing controls, adds a WordlePictureBox sized to it
 * and forwards the form's key presses to it, while clicks on the drawn keyboard reach the same
 * letter handling. Pressing 1 or 2 picks a secret word and starts a round; letters fill the
 * current row, Enter scores it against the secret, Back deletes and Escape returns to the welcome
 * text. Status messages block keyboard input until a 250 ms timer clears them about two seconds
 * later, and each state change ends with Invalidate so OnPaint redraws.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Timers;
using System.Collections.Generic;

namespace TelneRel.EasterEgg.Wordle
{
	#region Wordle

	internal class Wordle : IEasterEgg, IDisposable
	{
		#region Members

		private string key = "555";
		private WordlePictureBox picEasterEgg = null;

		#endregion

		#region Events

		public event RefreshRequest OnRefreshRequest;

		#endregion

		#region Constructor

		public Wordle ()
		{
		}

		#endregion

		#region Properties

		public string Key {
			get {
				return key;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Installs the game only when the form holds exactly one control whose child collection
		/// exists; any failed check returns false with the form untouched. On success every
		/// existing child of that container is hidden rather than removed, the game box is added at
		/// the origin with the container's current size, and true is returned.
		/// </summary>
		public bool Initialize (Form form)
		{
			bool changed = false;
			if (form == null)
				return changed;
			if (form.Controls == null)
				return changed;
			if (form.Controls.Count != 1)
				return changed;
			Control container = form.Controls [0];
			if (container == null)
				return changed;
			if (container.Controls == null)
				return changed;

			foreach (Control control in container.Controls)
				control.Visible = false;

			picEasterEgg = new WordlePictureBox ();
			picEasterEgg.BackColor = Color.FromArgb (255, 64, 64, 64);
			picEasterEgg.Location = new Point (0, 0);
			picEasterEgg.Name = "picEasterEgg";
			picEasterEgg.Size = new Size (container.Width, container.Height);
			picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
			picEasterEgg.TabIndex = 19;
			picEasterEgg.TabStop = false;
			picEasterEgg.Visible = true;
			container.Controls.Add (picEasterEgg);

			// KeyPreview lets the form see key presses before the focused child does, so typing
			// reaches the game even when the picture box lacks focus; the handler rechecks the
			// field because Dispose sets it to null while the subscription stays attached.
			form.KeyPreview = true;
			form.KeyPress += new KeyPressEventHandler ((s, e) =>
			{
				if (picEasterEgg != null) picEasterEgg.KeyboardPress (e);
			});

			changed = true;
			return changed;
		}

		/// <summary>
		/// Disposes the picture box once; later calls return early because the field is cleared.
		/// </summary>
		public void Dispose ()
		{
			if (picEasterEgg == null)
				return;
			picEasterEgg.Dispose ();
			picEasterEgg = null;
		}

		#endregion
	}

	#endregion

	#region Classes

	/// <summary>
	/// Holds the whole game state and draws it: rows by columns gives the board (6 guesses of 5
	/// letters), and the three char lists record how each letter is coloured on the drawn keyboard.
	/// </summary>
	internal class WordlePictureBox : PictureBox
	{
		#region Members

		private string welcome = "WORDLE" + Environment.NewLine + "Press 1 for EASY level or 2 for HARD level." + Environment.NewLine + "Press ESCAPE to restart the game. Enjoy!";
		/// <summary>
		/// Keyboard order: the first ten letters form the top row, the next nine the middle and the
		/// last seven the bottom, matching the index breaks used by InitializeLayout.
		/// </summary>
		private char[] availableLetters = new char[] { 'Q', 'W', 'E', 'R', 'T', 'Y', 'U', 'I', 'O', 'P', 'A', 'S', 'D', 'F', 'G', 'H', 'J', 'K', 'L', 'Z', 'X', 'C', 'V', 'B', 'N', 'M' };
		private List<AreaKeyChar> keyboard = new List<AreaKeyChar> ();
		private List<char> notFoundChars = null;
		private List<char> foundChars = null;
		private List<char> foundButDifferentChars = null;
		/// <summary>
		/// MinValue and an empty string both mean no message is pending; the timer stamps the time
		/// on its first tick after a message appears and clears both two seconds later.
		/// </summary>
		private DateTime errorTimestamp = DateTime.MinValue;
		private Rectangle errorArea = Rectangle.Empty;
		private string errorMessage = string.Empty;
		private Random rnd = null;
		private List<string> words = null;
		private string wordToFind = string.Empty;
		private List<ColorWord> wordTries = null;
		private ColorWord currentWord = null;
		private int rows = 6;
		private int columns = 5;
		private Size cellSize = new Size (10, 15);
		private System.Timers.Timer timer = null;
		private bool running = false;
		private bool endGame = false;

		#endregion

		#region Constructor

		/// <summary>
		/// Double buffering avoids flicker from the full clear-and-redraw in OnPaint; the timer is
		/// created here but stays disabled until a key press enables it.
		/// </summary>
		public WordlePictureBox () : base ()
		{
			DoubleBuffered = true;
			InitializeTimer ();
		}

		#endregion

		#region Methods

		internal void KeyboardPress (KeyPressEventArgs e)
		{
			AnalyzeKeyboardPress (e);
		}

		/// <summary>
		/// Keys arrive here when the box itself has focus, and through KeyboardPress when the form
		/// previews them; both use the same analysis.
		/// </summary>
		protected override void OnKeyPress (KeyPressEventArgs e)
		{
			base.OnKeyPress (e);
			AnalyzeKeyboardPress (e);
		}

		/// <summary>
		/// Maps the click point to the first keyboard rectangle containing it; a click outside
		/// every key leaves c at 0 and is ignored. Clicks go straight to letter handling, so level
		/// selection and Escape are keyboard only.
		/// </summary>
		protected override void OnMouseClick (MouseEventArgs e)
		{
			base.OnMouseClick (e);
			if (keyboard == null)
				return;
			char c = (char)0;
			for (int i = 0; i < keyboard.Count; i++)
				if (keyboard [i].Area.Contains (e.Location))
				{
					c = keyboard [i].Char;
					break;
				}
			if (c == (char)0)
				return;
			AnalyzeLetter (c);
			Invalidate ();
		}

		/// <summary>
		/// The message is painted first, then either the welcome text or the board and keyboard,
		/// all on the same cleared surface.
		/// </summary>
		protected override void OnPaint (PaintEventArgs e)
		{
			e.Graphics.Clear (BackColor);
			if (!string.IsNullOrEmpty (errorMessage))
			{
				DrawMessage (e.Graphics);
			}
			if (!running)
			{
				DrawWelcome (e.Graphics);
			}
			else
			{
				DrawBoard (e.Graphics);
				DrawKeyboard (e.Graphics);
			}
		}

		protected override void Dispose (bool disposing)
		{
			DeInitializeTimer ();
			base.Dispose (disposing);
		}

		/// <summary>
		/// Derives every keyboard and message rectangle from the current control size, so it runs
		/// at each level start and a later resize keeps the old geometry. Example at 800x600: cell
		/// width (800-3-15)/20 = 39 and height (600-3-18)/6 = 96; the gap starts at 39*5+15+6 = 216
		/// and gains (800-216-440)/2 = 72, giving x = 288, while y = 96*3-6 = 282.
		/// </summary>
		private void InitializeLayout ()
		{
			cellSize = new Size ((Width - 3 - 3 * columns) / (columns * 4), (Height - 3 - 3 * rows) / rows);		// RESET Cell size
			int orizontalGap = cellSize.Width * columns + 3 * columns + 6;
			orizontalGap += (Width - orizontalGap - (cellSize.Width * 10 + 10 * columns)) / 2;													// Fix orizontal gap
			int verticalGap = cellSize.Height * (rows / 2) - 6;
			Point oLocation = new Point (orizontalGap, verticalGap);	// Upper left point of the keyboard
			// The message box is a strip at the top, starting at the keyboard's left edge, as wide
			// as the keyboard span and one board cell high.
			errorArea = new Rectangle (orizontalGap, 3, cellSize.Width * 10 + 10 * columns, (Height - 3 - 3 * rows) / rows);		// Reset Error Box
			keyboard = new List<AreaKeyChar> ();
			int o = 0;
			for (int i = 0; i < availableLetters.Length; i++)
			{
				Rectangle r = Rectangle.Empty;

				// Start a new keyboard row
				if (i == 10 | i == 19)
					o = 0;

				// The middle row is shifted half a cell and the bottom row one and a half cells
				// right of the top row, each row one cell height plus 3 pixels lower.
				if (i < 10)
					r = new Rectangle (cellSize.Width * o + 3 * o + oLocation.X, oLocation.Y, cellSize.Width, cellSize.Height);
				else
					if (i < 19)
					r = new Rectangle (cellSize.Width * o + 3 * o + oLocation.X + cellSize.Width / 2, cellSize.Height + 3 + oLocation.Y, cellSize.Width, cellSize.Height);
				else
					r = new Rectangle (cellSize.Width * o + 3 * o + oLocation.X + cellSize.Width * 3 / 2, cellSize.Height * 2 + 6 + oLocation.Y, cellSize.Width, cellSize.Height);
				keyboard.Add (new AreaKeyChar (availableLetters [i], r));
				o++;
			}
			// Enter (CR) sits on the bottom row starting one cell left of the keyboard origin and
			// Back (backspace) at the right end of that row; both are 2.5 cells wide minus 6
			// pixels.
			keyboard.Add (new AreaKeyChar ((char)13, new Rectangle (oLocation.X - cellSize.Width, cellSize.Height * 2 + 6 + oLocation.Y, cellSize.Width * 5 / 2 - 6, cellSize.Height)));
			keyboard.Add (new AreaKeyChar ((char)8, new Rectangle (cellSize.Width * 8 + 24 + oLocation.X + cellSize.Width / 2, cellSize.Height * 2 + 6 + oLocation.Y, cellSize.Width * 5 / 2 - 6, cellSize.Height)));
		}

		private void AnalyzeKeyboardPress (KeyPressEventArgs e)
		{
			// While a message is shown every key is dropped, so after a win or loss the player
			// waits for the timer to clear it before 1, 2 or Escape work.
			if (!string.IsNullOrEmpty (errorMessage))
				return;
			// Level 1 draws only from the common list and level 2 from common plus rare; the
			// chosen list is also the one a guess must belong to, and all per-round state is
			// reset.
			if (e.KeyChar == '1')	// Easiest level
			{
				endGame = false;
				running = true;
				InitializeLayout ();
				words = new List<string> ();
				words.AddRange (Words.wordsCommon);
				wordToFind = words [GetRandomNumber (0, words.Count - 1)];
				wordTries = null;
				currentWord = null;
				notFoundChars = new List<char> ();
				foundChars = new List<char> ();
				foundButDifferentChars = new List<char> ();
			}
			else
				if (e.KeyChar == '2')	// Hardest level
			{
				endGame = false;
				running = true;
				InitializeLayout ();
				words = new List<string> ();
				words.AddRange (Words.wordsCommon);
				words.AddRange (Words.wordsRare);
				wordToFind = words [GetRandomNumber (0, words.Count - 1)];
				wordTries = null;
				currentWord = null;
				notFoundChars = new List<char> ();
				foundChars = new List<char> ();
				foundButDifferentChars = new List<char> ();
			}
			else
				if (e.KeyChar == (char)27)
			{
				// Escape returns to the welcome screen and drops the generator, so the next round
				// seeds a new one.
				endGame = false;
				running = false;
				rnd = null;
				wordToFind = string.Empty;
				wordTries = null;
				currentWord = null;
				notFoundChars = null;
				foundChars = null;
				foundButDifferentChars = null;
			}
			else
			{
				AnalyzeLetter (e.KeyChar);
			}
			// The timer runs during play or while a message waits to be cleared, and stops
			// otherwise.
			timer.Enabled = running || !string.IsNullOrEmpty (errorMessage);
			Invalidate ();
		}

		/// <summary>
		/// Ignored once a round has ended. Input is upper-cased before the check, so lower-case
		/// typing is accepted; anything outside A-Z other than Enter and Back raises an error
		/// message.
		/// </summary>
		private void AnalyzeLetter (char k)
		{
			if (endGame)
				return;
			if (k == (char)13)		// ENTER
			{
				CheckWord ();
			}
			else
				if (k == (char)8)	// BACK
			{
				RemoveLetter ();
			}
			else		// OTHER
			{
				char kk = char.ToUpper (k);
				if (!availableLetters.Contains (kk))
					errorMessage = "Please enter a valid character";
				else
				{
					AddLetter (kk);
				}
			}
		}

		/// <summary>
		/// Does nothing before a round has picked a word; the row is created lazily and letters
		/// beyond the column count are dropped.
		/// </summary>
		private void AddLetter (char k)
		{
			if (string.IsNullOrEmpty (wordToFind))
				return;
			if (currentWord == null)
				currentWord = new ColorWord (columns);
			if (currentWord.IsFull)
				return;
			currentWord.Add (k, Color.Transparent);
			Invalidate ();
		}

		private void RemoveLetter ()
		{
			if (currentWord == null)
				return;
			currentWord.Remove ();
			Invalidate ();
		}

		/// <summary>
		/// Scores a full row in two passes: exact matches first, then wrong-position letters,
		/// limited by how many copies of that letter remain unmatched in the secret.
		/// </summary>
		private void CheckWord ()
		{
			if (currentWord == null || !currentWord.IsFull)
				return;
			if (words == null)
				return;
			if (wordTries == null)
				wordTries = new List<ColorWord> ();
			if (notFoundChars == null)
				notFoundChars = new List<char> ();
			if (foundChars == null)
				foundChars = new List<char> ();
			if (foundButDifferentChars == null)
				foundButDifferentChars = new List<char> ();

			string s = currentWord.ToString ();
			// Rejected guesses set a message and return with the row kept, so the player can edit
			// it.
			if (!words.Contains (s))
			{
				errorMessage = "Please enter a valid word";
				return;
			}
			if (wordTries.Any (x => string.Compare (x.ToString (), s) == 0))
			{
				errorMessage = "Please enter a different word";
				return;
			}
			// lsT holds the secret's letters still available for orange marks; lsW holds guess
			// letters not yet accounted for, which end up as not-found keys.
			char[] chars = wordToFind.ToCharArray ();
			List<char> lsT = new List<char> (chars);				// List good one
			List<char> lsW = new List<char> (currentWord.Chars);	// List to remove
			// Example: secret APPLE, guess PAPER. Pass one greens the P at index 2, leaving lsT =
			// A,P,L,E and lsW = P,A,E,R.
			for (int i = 0; i < currentWord.Chars.Count; i++)
			{
				char cR = chars [i];
				char cW = currentWord.Chars [i];
				if (cR == cW)
				{
					currentWord.Colors [i] = Color.Green;
					if (!foundChars.Contains (cR))
						foundChars.Add (cR);
					lsW.Remove (cR);
					lsT.Remove (cR);
				}
			}
			// Pass two then marks P, A and E orange, each removing one copy from lsT and every
			// copy from lsW, and R stays dark, so only R is added to notFoundChars.
			for (int i = 0; i < currentWord.Chars.Count; i++)
			{
				if (currentWord.Colors [i] == Color.Green)
					continue;
				char cW = currentWord.Chars [i];
				if (lsT.Contains (cW))
				{
					currentWord.Colors [i] = Color.Orange;
					if (!foundButDifferentChars.Contains (cW))
						foundButDifferentChars.Add (cW);
					lsW.RemoveAll (x => x == cW);
					lsT.Remove (cW);
				}
				else
				{
					currentWord.Colors [i] = Color.FromArgb (255, 32, 32, 32);
				}
			}
			// notFoundChars may gain the same letter more than once; DrawKeyboard only checks
			// membership and gives green and orange precedence.
			notFoundChars.AddRange (lsW.ToArray ());
			wordTries.Add (currentWord);

			// A match wins even on the sixth try because it is checked before the try count; both
			// outcomes set endGame, which blocks further letters.
			if (string.Compare (s, wordToFind) == 0)
			{
				errorMessage = "YOU WON!";
				endGame = true;
			}
			else
				if (wordTries.Count >= rows)
			{
				errorMessage = "YOU LOST:" + Environment.NewLine + wordToFind; ;
				endGame = true;
			}

			// Clearing the row lets the next letter start a fresh one on the following board line.
			currentWord = null;
			Invalidate ();
		}

		/// <summary>
		/// SynchronizingObject makes Elapsed run on the control's UI thread, so TimerElapsed can
		/// touch fields and call Invalidate directly; any existing timer is released first.
		/// </summary>
		private void InitializeTimer ()
		{
			DeInitializeTimer ();
			timer = new System.Timers.Timer (250);
			timer.SynchronizingObject = this;
			timer.Elapsed += new ElapsedEventHandler (TimerElapsed);
		}

		private void DeInitializeTimer ()
		{
			if (timer == null)
				return;
			try
			{
				timer.Elapsed -= new ElapsedEventHandler (TimerElapsed);
				timer.Dispose ();
			}
			catch
			{
			}
			finally
			{
				timer = null;
			}
		}

		/// <summary>
		/// The first tick after a message appears only records the time; the message is cleared on
		/// the first tick at least two seconds later, so it lasts roughly 2 to 2.25 seconds at the
		/// 250 ms interval.
		/// </summary>
		private void TimerElapsed (object sender, EventArgs e)
		{
			if (string.IsNullOrEmpty (errorMessage))
				return;
			if (errorTimestamp == DateTime.MinValue)
				errorTimestamp = DateTime.UtcNow;
			if (DateTime.UtcNow.Subtract (errorTimestamp).TotalSeconds < 2)
				return;
			errorMessage = string.Empty;
			errorTimestamp = DateTime.MinValue;
			Invalidate ();
		}

		/// <summary>
		/// NextDouble is in [0, 1), so the floor lies in 0..(upper-lower) and the result includes
		/// both bounds. Example: bounds 0 and 99 with x = 0.537 give floor(53.7) = 53.
		/// </summary>
		private int GetRandomNumber (int lowerbound, int upperbound)
		{
			// The seed is the current millisecond, so at most 1000 distinct sequences are
			// possible.
			if (rnd == null)
				rnd = new Random (DateTime.UtcNow.Millisecond);
			double x = rnd.NextDouble ();
			return Convert.ToInt32 (Math.Floor ((upperbound - lowerbound + 1) * x)) + lowerbound;
		}

		private void DrawMessage (Graphics g)
		{
			if (string.IsNullOrEmpty (errorMessage))
				return;
			if (g == null)
				return;

			using (StringFormat sf = new StringFormat ())
			{
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				using (SolidBrush b = new SolidBrush (Color.White))
				{
					using (Font f = new Font (this.Font.Name, 15f))
					{
						g.DrawString (errorMessage, f, b, errorArea, sf);
					}
				}
			}
		}

		private void DrawWelcome (Graphics g)
		{
			if (string.IsNullOrEmpty (welcome))
				return;
			if (g == null)
				return;

			using (StringFormat sf = new StringFormat ())
			{
				sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
				using (SolidBrush b = new SolidBrush (Color.White))
				{
					using (Font f = new Font (this.Font.Name, 15f))
					{
						g.DrawString (welcome, f, b, Bounds, sf);
					}
				}
			}
		}

		/// <summary>
		/// Draws finished tries on the first rows, the row in progress on the next row only, and
		/// empty outlined cells elsewhere; written keeps the current word from repeating on later
		/// rows. The board uses a fixed 5-pixel origin, independent of the keyboard offset from
		/// InitializeLayout.
		/// </summary>
		private void DrawBoard (Graphics g)
		{
			bool written = false;
			int oX = 5;
			int oY = 5;
			for (int r = 0; r < rows; r++)
			{
				bool checkThisRow = false;
				for (int c = 0; c < columns; c++)
				{
					Rectangle rect = new Rectangle (cellSize.Width * c + 3 * c + oX, cellSize.Height * r + 3 * r + oY, cellSize.Width, cellSize.Height);

					if (wordTries != null && r < wordTries.Count)
					{
						// Existing tries
						ColorWord w = wordTries [r];
						if (w != null && c < w.Chars.Count && c < w.Colors.Count)
						{
							using (SolidBrush b = new SolidBrush (w.Colors [c]))
							{
								g.FillRectangle (b, rect);
							}
							using (StringFormat sf = new StringFormat ())
							{
								sf.Alignment = StringAlignment.Center;
								sf.LineAlignment = StringAlignment.Center;
								using (SolidBrush b = new SolidBrush (Color.White))
								{
									using (Font f = new Font (this.Font.Name, 15f))
									{
										g.DrawString (w.Chars [c].ToString (), f, b, rect, sf);
									}
								}
							}
						}
					}
					else
						if (currentWord != null && !written)
					{
						// Current try
						checkThisRow = true;
						if (c < currentWord.Chars.Count && c < currentWord.Colors.Count)
						{
							using (SolidBrush b = new SolidBrush (currentWord.Colors [c]))
							{
								g.FillRectangle (b, rect);
							}
							using (StringFormat sf = new StringFormat ())
							{
								sf.Alignment = StringAlignment.Center;
								sf.LineAlignment = StringAlignment.Center;
								using (SolidBrush b = new SolidBrush (Color.White))
								{
									using (Font f = new Font (this.Font.Name, 15f))
									{
										g.DrawString (currentWord.Chars [c].ToString (), f, b, rect, sf);
									}
								}
							}
						}
					}

					using (Pen p = new Pen (Color.White, 2))
					{
						g.DrawRectangle (p, rect);
					}
				}
				if (checkThisRow)
					written = true;
			}
		}

		private void DrawKeyboard (Graphics g)
		{
			if (g == null)
				return;
			if (keyboard == null)
				return;

			for (int i = 0; i < keyboard.Count; i++)
			{
				string s = keyboard [i].ToString ();
				char c = keyboard [i].Char;
				Rectangle rect = keyboard [i].Area;
				// Colour priority is green, then orange, then dark, so a letter keeps its best
				// state across tries; Enter and Back match none and stay transparent.
				Color colorBack = foundChars.Contains (c) ? Color.Green : foundButDifferentChars.Contains (c) ? Color.Orange : notFoundChars.Contains (c) ? Color.FromArgb (255, 32, 32, 32) : Color.Transparent;
				using (SolidBrush b = new SolidBrush (colorBack))
				{
					g.FillRectangle (b, rect);
				}
				using (StringFormat sf = new StringFormat ())
				{
					sf.Alignment = StringAlignment.Center;
					sf.LineAlignment = StringAlignment.Center;
					using (SolidBrush b = new SolidBrush (Color.White))
					{
						using (Font f = new Font (this.Font.Name, 15f))
						{
							g.DrawString (s, f, b, rect, sf);
						}
					}
				}
				using (Pen p = new Pen (Color.FromArgb (255, 32, 32, 32)))
				{
					g.DrawRectangle (p, rect);
				}
			}
		}

		#endregion

		#region Private classes

		/// <summary>
		/// One guess row as parallel letter and colour lists capped at the column count; letters
		/// enter transparent and CheckWord overwrites the colours in place.
		/// </summary>
		private class ColorWord
		{
			#region Properties

			public List<char> Chars { get; set; }

			public List<Color> Colors { get; set; }

			public bool IsFull {
				get {
					if (Chars == null | Colors == null)
						return false;
					return Chars.Count >= capacity & Colors.Count >= capacity;
				}
			}

			#endregion

			#region Members

			int capacity = 0;

			#endregion

			#region Constructor

			public ColorWord(int capacity)
			{
				this.capacity = capacity;
				Chars = new List<char> (capacity);
				Colors = new List<Color> (capacity);
			}

			#endregion

			#region Methods

			public void Add (char ch, Color co)
			{
				if (Chars == null | Colors == null)
					return;
				if (Chars.Count >= capacity | Colors.Count >= capacity)
					return;
				Chars.Add (ch);
				Colors.Add (co);
			}

			/// <summary>
			/// Drops the last letter and its colour; an empty row is left as it is.
			/// </summary>
			public void Remove ()
			{
				if (Chars == null | Colors == null)
					return;
				if (Chars.Count <= 0 | Colors.Count <= 0)
					return;
				Chars.RemoveAt (Chars.Count - 1);
				Colors.RemoveAt (Colors.Count - 1);
			}

			/// <summary>
			/// Upper-casing makes the text comparable with the secret word and the word list in
			/// CheckWord.
			/// </summary>
			public override string ToString ()
			{
				if (Chars == null)
					return string.Empty;
				return new string (Chars.ToArray ()).ToUpper ();
			}

			#endregion
		}

		/// <summary>
		/// Links a key to the rectangle used both for hit testing and for drawing; ToString gives
		/// the label painted on it.
		/// </summary>
		private class AreaKeyChar
		{
			#region Properties

			public char Char { get; set; }

			public Rectangle Area { get; set; }

			#endregion

			#region Constructor

			public AreaKeyChar(char c, Rectangle a)
			{
				Char = c;
				Area = a;
			}

			#endregion

			#region Methods

			public override string ToString ()
			{
				if (Char == '\r')				// 13
					return "Enter";
				else
					if (Char == '\b')			// 8
					return "Back";
				else
					return Char.ToString ();
			}

			#endregion
		}

		#endregion
	}

	#endregion
}
