/*
 * Defines a marker attribute and an exception type for CSV handling, plus a borderless form that
 * shows a bitmap as a per-pixel-alpha layered window. OnLoad applies the layered and transparent
 * extended styles from the flags the constructor sets. Timer then composes the image and the
 * DrawGraphics overlay on a copy and pushes the result with UpdateLayeredWindow. Left-button drags
 * move the window, and a double-click closes it when IsClosable is set. AsyncShow and AsyncClose
 * re-post themselves to the UI thread when they are called from another thread.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.CsvSerializer {
	public class CsvIgnoreAttribute : Attribute {
		public CsvIgnoreAttribute() { }
	}

	public class InvalidCsvFormatException : Exception {
		public InvalidCsvFormatException(string message)
			: base(message) { }

		public InvalidCsvFormatException(string message, Exception ex)
			: base(message, ex) { }
	}
}

namespace TelneRel.Forms {
	public class LayeredForm: Form {
		private delegate void DrawCallback();
		private DrawCallback dc;

		#region プロパティ
		public Image Image { get; set; }
		public Point ImagePosition { get; set; }
		public bool IsLayered { get; set; }
		public bool IsTransparent { get; set; }
		public bool IsClosable { get; set; }
		#endregion

		/// <summary>
		/// With an image, the window is centred from the image size: a 1920x1080 screen and a
		/// 400x300 image give Left 760 and Top 390. Size starts at 0 because UpdateLayeredWindow
		/// sizes the window to the bitmap. Only this path turns IsLayered on.
		/// </summary>
		public LayeredForm(Bitmap img): base() {
			InitializeComponent();

			Image = img;
			ImagePosition = new Point(15, 15);
			// Manual overrides the CenterScreen set in InitializeComponent, so the Left and Top
			// computed below are kept.
			StartPosition = FormStartPosition.Manual;
			FormBorderStyle = FormBorderStyle.None;
			ShowInTaskbar = false;
			DoubleBuffered = true;

			if(Image != null) {
				Left = Screen.PrimaryScreen.Bounds.Width/2 - Image.Width/2;
				Top = Screen.PrimaryScreen.Bounds.Height/2 - Image.Height/2;
				Width = 0;
				Height = 0;
				IsLayered = true;
				IsTransparent = false;
			}
		}

		public LayeredForm(): this(null) { }

		protected override void Dispose(bool disposing) {
			DeInit();
			base.Dispose(disposing);
		}

		protected override void OnLoad(EventArgs e) {
			// The styles are applied before base.OnLoad, so Load handlers already see a layered
			// window. WS_EX_TRANSPARENT lets mouse input pass through, which disables dragging.
			int exStyle = CreateParams.ExStyle;

			if(IsLayered) {
				exStyle |= API.Consts.LibConsts.WS_EX_LAYERED;
			}
			if(IsTransparent) {
				exStyle |= API.Consts.LibConsts.WS_EX_TRANSPARENT;
			}
			API.Windows.modWindows.SetWindowLong(Handle, API.Consts.LibConsts.GWL_EXSTYLE, exStyle);

			base.OnLoad(e);
		}

		/// <summary>
		/// 派生クラス側でイベントハンドラで記述するイメージ。
		/// </summary>
		/// <param name="g">graphics instance.</param>
		protected virtual void DrawGraphics(Graphics g) { }

		private Bitmap _temp = null;
		private Point _startPoint = Point.Empty;

		private void LayeredForm_MouseMove(object sender, MouseEventArgs e) {
			if(e.Button == MouseButtons.Left) {
				// e is relative to the window, which moves with the cursor, so the delta is
				// measured from the point grabbed in MouseDown.
				Top += e.Y - _startPoint.Y;
				Left += e.X - _startPoint.X;
			}
		}

		private void LayeredForm_MouseDown(object sender, MouseEventArgs e) {
			if(e.Button == MouseButtons.Left) {
				_startPoint = new Point(e.X, e.Y);
			}
		}

		private void LayeredForm_MouseDoubleClick(object sender, MouseEventArgs e) {
			if(!IsClosable)
				return;

			if(e.Button == MouseButtons.Left) {
				Close();
			}
		}

		public void AsyncShow() {
			if(InvokeRequired) {
				MethodInvoker mi = new MethodInvoker(AsyncShow);
				// BeginInvoke queues the call and returns at once; the UI thread then takes the
				// else branch.
				BeginInvoke(mi);
				mi = null;
			}
			else {
				Show();
				Functions.SystemInfo.LibSystem.ShortWaitMsec(20);
			}
		}

		public void AsyncClose() {
			if(InvokeRequired) {
				MethodInvoker mi = new MethodInvoker(AsyncClose);
				BeginInvoke(mi);
				mi = null;
			}
			else {
				Close();
			}
		}

		public void Timer() {
			Drawing();
		}

		/// <summary>
		/// 表示更新時に呼び出す
		/// </summary>
		private void Drawing() {
			if(Image == null)
				return;

			IntPtr hdc = IntPtr.Zero;
			IntPtr hMemDc = IntPtr.Zero;
			IntPtr hBitmap = IntPtr.Zero;
			IntPtr hOld = IntPtr.Zero;

			try {
				// Re-entrant calls are skipped; the flag is cleared in finally even on error.
				if(isDrawing)
					return;
				isDrawing = true;

				hdc = API.Windows.modWindows.GetDC(IntPtr.Zero);
				hMemDc = API.Windows.modWindows.CreateCompatibleDC(hdc);
				_temp = Image.Clone() as Bitmap;

				using(Graphics g = Graphics.FromImage(_temp)) {
					if(Image != null) {
						g.DrawImage(Image, ImagePosition.X, ImagePosition.Y, Image.Width, Image.Height);
					}
					DrawGraphics(g);
				}

				// Transparent black fills pixels with no alpha, so that per-pixel alpha survives
				// into the HBITMAP.
				hBitmap = _temp.GetHbitmap(Color.FromArgb(0));
				hOld = API.Windows.modWindows.SelectObject(hMemDc, hBitmap);

				API.Structures.SizeStruct sz = new API.Structures.SizeStruct {
					X = _temp.Width,
					Y = _temp.Height
				};

				API.Structures.PointStruct pointSource = new API.Structures.PointStruct();

				API.Structures.PointStruct topPos = new API.Structures.PointStruct() {
					X = Left,
					Y = Top
				};

				API.Structures.BlendFunctionStruct blend = new API.Structures.BlendFunctionStruct();
				blend.BlendOp = API.Consts.LibConsts.AC_SRC_OVER;
				blend.BlendFlags = 0;
				blend.AlphaFormat = API.Consts.LibConsts.AC_SRC_ALPHA;
				// 255 applies no extra fade, so only the bitmap's own alpha decides visibility.
				blend.SourceConstantAlpha = 255;

				// Places the window at Left/Top, sized to the bitmap, copying from the source
				// origin (0,0).
				API.Windows.modWindows.UpdateLayeredWindow(
					Handle,
					hdc,
					ref topPos,
					ref sz,
					hMemDc,
					ref pointSource,
					0,
					ref blend,
					API.Consts.LibConsts.ULW_ALPHA
				);
			} catch {
			} finally {
				// Exceptions are swallowed; cleanup still runs. The old object is selected back
				// before DeleteObject, because a bitmap still selected into a DC cannot be
				// deleted.
				if(hdc != IntPtr.Zero) {
					API.Windows.modWindows.ReleaseDC(IntPtr.Zero, hdc);
				}
				if(hBitmap != IntPtr.Zero) {
					hOld = API.Windows.modWindows.SelectObject(hMemDc, hOld);
					API.Windows.modWindows.DeleteObject(hBitmap);
				}
				API.Windows.modWindows.DeleteDC(hMemDc);

				if(_temp != null) {
					_temp.Dispose();
					_temp = null;
				}
				GC.Collect();
				isDrawing = false;
			}
		}

		/// <summary>
		/// 再描画が必要な時に呼び出す。
		/// </summary>
		private void Draw() {
			if(InvokeRequired) {
				// The delegate is created once and reused for every marshalled redraw.
				if(dc == null)
					dc = new DrawCallback(Draw);
				try {
					BeginInvoke(dc);
				} catch {
				} finally {
				}
			}
			else {
				Drawing();
			}
		}

		private void DeInit() {
			// Called from Dispose before base cleanup, dropping the cached delegate and forcing a
			// collection.
			dc = null;

			GC.WaitForPendingFinalizers();
			GC.Collect();
		}

		private void InitializeComponent() {
			SuspendLayout();
			ClientSize = new Size(284, 262);
			Name = "LayeredForm";
			StartPosition = FormStartPosition.CenterScreen;
			MouseDoubleClick += new MouseEventHandler(LayeredForm_MouseDoubleClick);
			MouseDown += new MouseEventHandler(LayeredForm_MouseDown);
			MouseMove += new MouseEventHandler(LayeredForm_MouseMove);
			ResumeLayout(false);
		}

		private bool isDrawing = false;
	}
}
