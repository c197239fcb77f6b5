namespace TelneRel.Controls
{
  using System;
  using System.ComponentModel;
  using System.Drawing;
  using System.Windows.Forms;
  using System.Drawing.Text;
  using System.Drawing.Drawing2D;
  using ComponentFactory.Krypton.Toolkit;

  /// <summary>
	/// 	
	/// Requirements and ComponentFactory.Krypton classes: 
	/// This class is styled for KryptonListBox from ComponentFactory.Krypton.Toolkit library
  /// http://www.componentfactory.com/blog/
  /// 
  /// The control creates a listbox of all fonts avalable on the system with the ability to preview
  /// the fonts in action, and see the fonts sample.
  /// Another useability would be to toggle the Image option to True for use as a menu of fonts
  /// in a Richtextbox or other usefull manner.  Then when selecting the SelectedItem in the Fontbox
  /// set the Selected Font to the control in question example is with a richtextbox, 
  /// the Richtextbox.SelectionFont = new Font(Fontbox.SelectedItem.ToString(), 0);
  /// taking care that the richtextbox is selected before the code is run...	 
	/// </summary>
	public class FontSkinListBox : KryptonListBox
	{
    private Font nfont;
    private int maxwid;
    /// <summary>
    /// Whether each row also shows the sample text right-aligned in its own font.
    /// </summary>
    private bool both;
    private Image ttimg;
    private bool imgVisible = false;
    private string samplestr = "The Quick Red Fox Jumped Over The Lazy Brown Dog";
    private IPalette _palette;
    private PaletteRedirect _paletteRedirect;
    private Color _gradientStartColor;
    private Color _gradientEndColor;
    private Color _gradientMiddleColor;
    private Color _textColor;

    public FontSkinListBox()
    {
      // The rows are drawn and measured by the handlers below, in the global palette's colors.
      _palette = KryptonManager.CurrentGlobalPalette;
      _paletteRedirect = new PaletteRedirect();
      InitColors();
      ListBox.DrawMode = DrawMode.OwnerDrawVariable;
      ListBox.MeasureItem += OnMeasureItem;
      ListBox.DrawItem += OnDrawItem;
      AddItems();
    }

		public string ExampleText
		{
			  get
			  {
          return samplestr;
			  }
			  set
			  {
          samplestr = value;
			  }
		} 
 
		public bool ExampleVisible
    {
        get
        {
            return both;
        }
        set
        {
            both = value;
        }  
    }

    public bool ImageVisible
    {
        get
        {
            return imgVisible;
        }
        set
        {
            imgVisible = value;
        }
    }

    public Image Image
    {
        get
        {
            return ttimg;
        }
        set
        {
            ttimg = value;
        }
    }

    private void InitColors()
    {
      // Colors stay at their defaults until a palette is assigned; the paint hook makes palette
      // repaints also repaint this list.
      if (_palette != null)
      {
        _palette.PalettePaint += new EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);

        _gradientStartColor = _palette.GetBackColor2(PaletteBackStyle.GridBackgroundList,
                                                     PaletteState.Pressed);
        _gradientMiddleColor = _palette.GetBackColor1(PaletteBackStyle.GridBackgroundList,
                                                      PaletteState.CheckedNormal);
        _gradientEndColor = _palette.GetBackColor2(PaletteBackStyle.GridBackgroundList,
                                                   PaletteState.CheckedNormal);
        _textColor = _palette.ColorTable.MenuItemText;
      }
    }

    /// <summary>
    /// Overridden to update the colors when the palette changes
    /// </summary>
    /// <param name="sender">Source of event.</param>
    /// <param name="e">A EventArgs that contains the event data.</param>
    protected override void OnGlobalPaletteChanged(object sender,
                                                   EventArgs e)
    {
      // Do we need to unhook from a previous palette?
      if (_palette != null)
        _palette.PalettePaint -= new EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);

      // Get the new palette to use
      _palette = KryptonManager.CurrentGlobalPalette;
      
      // Update the redirection target
      _paletteRedirect.Target = _palette;
      
      InitColors();
      // Force repaint with the new palette
      this.Invalidate();
    }

    private void OnPalettePaint(object sender,
                                PaletteLayoutEventArgs e)
    {
      this.Invalidate();
    }

    /// <summary>
    /// Add items to list
    /// Adds the names of all fonts available on the system.
    /// </summary>
    private void AddItems()
    {
      //This part allows the control to be resizeable without an error at design time.
      if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
            return;

      foreach (FontFamily v in System.Drawing.FontFamily.Families)
      {
        if (v == null || !v.IsStyleAvailable(FontStyle.Regular))
          continue;
        Items.Add(v.Name);
      }
      if (Items.Count > 0)
        SelectedIndex = 0;
    }

    /// <summary>
    /// Measure item's size.
    /// </summary>
    /// <param name="sender">
    /// Owner control.
    /// </param>
    /// <param name="e">
    /// Information of item.
    /// </param>
    private void OnMeasureItem(object sender, System.Windows.Forms.MeasureItemEventArgs e)
    {
      // Without an image the default item height is kept and no width is tracked.
      if (ttimg == null)
        return;
      if (e.Index > -1)
      {
        int wid = 0;
        string strr = Items[e.Index].ToString();
        Graphics g = this.CreateGraphics();
        // Each row is sized by its own font at 10 points, so heights vary from font to font.
        e.ItemHeight = (int)g.MeasureString(strr, new Font(strr, 10)).Height;
        wid = (int)g.MeasureString(strr, new Font(strr, 10)).Width;

        if (both)
        {
          int height = (int)g.MeasureString(samplestr, new Font(strr, 10)).Height;
          int height1 = (int)g.MeasureString(Items[e.Index].ToString(), new Font("Arial", 10)).Height;
          int w = (int)g.MeasureString(samplestr, new Font(strr, 10)).Width;
          int w1 = (int)g.MeasureString(Items[e.Index].ToString(), new Font("Arial", 10)).Width;

          // With the sample shown, the row takes the taller of the sample in the item font and the
          // name in Arial, and the width of both.
          if (height > height1)
            height1 = height;

          e.ItemHeight = height1;
          wid = w + w1;
        }
        if (imgVisible)
          wid += (ttimg.Width * 2);

        if (wid > maxwid)
          maxwid = wid;

        // Capped at 20 pixels so large fonts do not produce very tall rows.
        if (e.ItemHeight > 20)
          e.ItemHeight = 20;
      }
    }

    /// <summary>
    /// Draw item.
    /// </summary>
    /// <param name="sender">
    /// Owner control.
    /// </param>
    /// <param name="e">
    /// Information to draw item.
    /// </param>
    private void OnDrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
    {
      //Check index
      if (e.Index > -1)
      {
        string strr = Items[e.Index].ToString();
        //The list item with the string and variable
        if (nfont != null)
          nfont.Dispose();
        nfont = new Font(strr, 10);
        int ct = 0;
        // Horizontal offset for the image; text starts at twice it to leave a gap after the icon.
        if (imgVisible && ttimg != null)
          ct = ttimg.Width;

        Color lightColor = _gradientStartColor;
        Color darkColor = _gradientEndColor;
        Color middleColor = _gradientMiddleColor;
        Color textColor = _textColor;

        if (both)
        {
          int w = 0;
          // With the sample shown the name is in Arial so it stays readable, and the sample on the
          // right is in the item font.
          using (Font wrt = new Font("Arial", 10))
          {
            using (Graphics g = this.CreateGraphics())
            {
              w = (int)g.MeasureString(strr, wrt).Width;
            }

            //If the control item doesn't have the focus then draw all items in normal state !!
            if ((e.State & DrawItemState.Selected) == 0)
            {
              //Fillerrect  keeps the fill around the colored text box, drawstring does the listbox text string
              using (SolidBrush brsh = new SolidBrush(SystemColors.Window))
              {
                e.Graphics.FillRectangle(brsh, e.Bounds.X + ct, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);
              }
              using (SolidBrush brush = new SolidBrush(textColor))
              {
                e.Graphics.DrawString(strr, wrt, brush, e.Bounds.X + ct * 2, e.Bounds.Y);
              }
              //syntax to align drab text to right
              using (SolidBrush brush = new SolidBrush(textColor))
              {
                using (StringFormat sf = new StringFormat())
                {
                  sf.Alignment = StringAlignment.Far;
                  e.Graphics.DrawString(samplestr, nfont, brush, e.Bounds, sf);
                }
              }
            }
            else
            {
              DrawBlendGradient(e.Graphics, e.Bounds, lightColor,
                                darkColor, middleColor, 90);
  
              //else draw selected item
              using (SolidBrush brush = new SolidBrush(textColor))
              {
                e.Graphics.DrawString(strr, wrt, brush, e.Bounds.X + ct * 2, e.Bounds.Y);
              }
              //syntax to align draw text to right
              using (SolidBrush brush = new SolidBrush(textColor))
              {
                using (StringFormat sf = new StringFormat())
                {
                  sf.Alignment = StringAlignment.Far;
                  e.Graphics.DrawString(samplestr, nfont, brush, e.Bounds, sf);
                }
              }
            }
          }
        }
        else
        {
          //If the control item doesn't have the focus then draw all items in normal state !!
          if ((e.State & DrawItemState.Selected) == 0)
          {
            //Fillerrect  keeps the fill around the colored text box, drawstring does the listbox text string
            using (SolidBrush brsh = new SolidBrush(SystemColors.Window))
            {
              e.Graphics.FillRectangle(brsh, e.Bounds.X + ct, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);
            }
            using (SolidBrush brush = new SolidBrush(textColor))
            {
              e.Graphics.DrawString(strr, nfont, brush, e.Bounds.X + ct * 2, e.Bounds.Y);
            }
          }
          else
          {
            DrawBlendGradient(e.Graphics, e.Bounds, lightColor,
                              darkColor, middleColor, 90);

            //else draw selected item
            using (SolidBrush brush = new SolidBrush(textColor))
            {
              e.Graphics.DrawString(strr, nfont, brush, e.Bounds.X + ct * 2, e.Bounds.Y);
            }
          }
        }
        //draw the image if enabled
        if (imgVisible && ttimg != null)
          e.Graphics.DrawImage(ttimg, new Point(e.Bounds.X, e.Bounds.Y));
      }
    }
    
    private void DrawBlendGradient(Graphics g, Rectangle rect, Color LightColor,
                                   Color DarkColor, Color MiddleColor, float Angle)
    {
      // Two stops share position 0.5, giving a hard split: start to end color on the top half, end
      // to middle color on the bottom.
      ColorBlend cb = new ColorBlend(4);
      cb.Positions[0] = 0f;
      cb.Colors[0] = LightColor;
      cb.Positions[1] = 0.5f;
      cb.Colors[1] = DarkColor;
      cb.Positions[2] = 0.5f;
      cb.Colors[2] = DarkColor;
      cb.Positions[3] = 1f;
      cb.Colors[3] = MiddleColor;
      using (LinearGradientBrush brush = new LinearGradientBrush(rect, cb.Colors[0], cb.Colors[3], Angle))
      {
        brush.InterpolationColors = cb;
        // White underneath so semi-transparent palette colors blend over a known base.
        g.FillRectangle(Brushes.White, rect);
        g.FillRectangle(brush, rect);
      }
    }
  }
}
