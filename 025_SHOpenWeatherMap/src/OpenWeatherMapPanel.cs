/*
 * Binds an OpenWeatherMap source to this settings panel. SetSource keeps the source only if it is
 * an OpenWeatherMap and copies its values into the controls through SetPanel. GetSource copies the
 * controls back into that same object through GetPanel and returns it. The constructor fills the
 * combos first, because SetPanel only makes selections in combos that already hold items. Cities
 * are kept in the list box as city objects and stored on the source as ids, and picking a country
 * reloads the city combo.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using OpenWeatherMapWrapper;

namespace SHOpenWeatherMap
{
    public partial class OpenWeatherMapPanel : UserControl, ISourcePanel
    {
        #region Properties

        /// <summary>
        /// The source being edited. It is null until SetSource receives an OpenWeatherMap, and
        /// while null, SetPanel and GetPanel return early and Test reports an error.
        /// </summary>
        private OpenWeatherMap _weather;

        /// <summary>
        /// Matches Test's signature so Test can be re-run on the UI thread through Invoke.
        /// </summary>
        private delegate bool TestCallback();

        #endregion

        #region Constructor

        public OpenWeatherMapPanel()
        {
            // The designer must create the controls before the translation setters or FillCombos
            // touch them.
            InitializeComponent();
            InitializeLanguage();

            FillCombos();

            // These replace the empty captions that the designer gives the move buttons.
            cmdMoveUp.Text = "\u25B2"; // BIG UP arrow
            cmdMoveDown.Text = "\u25BC"; // BIG DOWN arrow
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Registers each caption setter with the translator, paired with its English key. Each
        /// setter passes the key through Translator.Instance.T itself.
        /// </summary>
        private void InitializeLanguage()
        {
            Translator.Instance.Push(SetMessageFormatLabel, "Message");
            Translator.Instance.Push(SetIntervalLabel, "Refresh seconds");
            Translator.Instance.Push(SetMetricLabel, "Metric");
            Translator.Instance.Push(SetLanguageLabel, "Language");
            Translator.Instance.Push(SetNameLabel, "Source Name");
            Translator.Instance.Push(SetAttentionLabel, "* parameters are obligatory");
            Translator.Instance.Push(SetTestButton, "Test");
            Translator.Instance.Push(SetMergeImagesCheck, "Merge avatar with message image");
            Translator.Instance.Push(SetHideImageCheck, "Hide image");
            Translator.Instance.Push(SetHideSenderCheck, "Hide sender");
            Translator.Instance.Push(SetHideBodyCheck, "Hide body");
        }
        /// <summary>
        /// A source of any other type sets _weather to null and leaves the controls unchanged.
        /// After that, GetSource returns null.
        /// </summary>
        public void SetSource(ISource source)
        {
            _weather = source as OpenWeatherMap;
            if (_weather == null) return;
            SetPanel();
        }
        /// <summary>
        /// Writes the control values into the object held by SetSource and returns that same
        /// instance, or null if none is held.
        /// </summary>
        public ISource GetSource()
        {
            GetPanel();
            return _weather;
        }
        /// <summary>
        /// Checks only the local inputs and downloads nothing. Called from another thread, it
        /// re-runs itself on the UI thread, and any exception from Invoke gives false.
        /// </summary>
        public bool Test()
        {
            if (InvokeRequired)
            {
                try
                {
                    return (bool)Invoke(new TestCallback(Test));
                }
                catch
                {
                    return false;
                }
            }
            // Clears the previous message. The checks then run in order: source, name, message
            // format. The first one that fails focuses its field, shows a message and returns
            // false.
            lblResult.Text = string.Empty;
            bool result = false;
            if (_weather == null)
            {
                lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                return result;
            }
            else if (string.IsNullOrEmpty(txtName.Text))
            {
                txtName.Focus();
                lblResult.Text = Translator.Instance.T("The social source name is required.");
                return result;
            }
            else if (string.IsNullOrEmpty(txtMessageFormat.Text))
            {
                txtMessageFormat.Focus();
                lblResult.Text = Translator.Instance.T("The message format is required.");
                return result;
            }
            // Reaching here means all three checks passed.
            result = true;

            if (!result)
                lblResult.Text = Translator.Instance.T("The social source download failed.");
            else
                lblResult.Text = Translator.Instance.T("Test connection successfully.");

            return result;
        }

        /// <summary>
        /// Each enum combo is filled from its enum's descriptions with the first item selected.
        /// GetPanel later maps the chosen string back with EnumDescription.GetValue. The city combo
        /// stays empty until a country is picked.
        /// </summary>
        private void FillCombos()
        {
            EnumDescription.FillEnumCombo(ref cboEnumAnchor, typeof(Anchor), true);
            if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedIndex = 0;

            EnumDescription.FillEnumCombo(ref cboEnumScale, typeof(ImageScale), true);
            if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedIndex = 0;

            EnumDescription.FillEnumCombo(ref cboMetric, typeof(MetricDegrees), true);
            if (cboMetric.Items.Count > 0) cboMetric.SelectedIndex = 0;

            EnumDescription.FillEnumCombo(ref cboLanguage, typeof(Language), true);
            if (cboLanguage.Items.Count > 0) cboLanguage.SelectedIndex = 0;

            cboFields.Items.Clear();
            // Each entry here is text that cmdAddFields_Click appends to the message format.
            cboFields.Items.AddRange(Wrapper.GetFields().ToArray());
            if (cboFields.Items.Count > 0) cboFields.SelectedIndex = 0;

            cboCity.Items.Clear();
            cboCountry.Items.Clear();
            cboCountry.Items.AddRange(OpenWeatherMapManagerSingleton.Instance.GetRegionInfo().ToArray());
        }
        /// <summary>
        /// Copies the source into the controls. Enum combos are selected by their description
        /// string, the same form GetPanel converts back.
        /// </summary>
        private void SetPanel()
        {
            if (_weather == null) return;
            lblTitle.Text = _weather.GetKey();
            lblTitle.Values.Image = Properties.Resources.OpenWeatherMap;
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(_weather.Avatar, 16, 16);
            txtName.Text = _weather.Name;
            txtMessageFormat.Text = _weather.MessageFormat;
            listCities.Items.Clear();
            if (_weather.Cities != null)
                for (int i = 0; i < _weather.Cities.Count; i++)
                {
                    // Each stored id is looked up in the manager, and ids it does not know are
                    // skipped. Because of that, they are dropped from the source on the next
                    // GetPanel.
                    var city = OpenWeatherMapManagerSingleton.Instance.GetCityById(_weather.Cities[i]);
                    if (city == null) continue;
                    listCities.Items.Add(city);
                    city = null;
                }

            if (cboMetric.Items.Count > 0) cboMetric.SelectedItem = _weather.Metric.GetDescription();
            if (cboLanguage.Items.Count > 0) cboLanguage.SelectedItem = _weather.Language.GetDescription();
            // The designer limits this control to 60 through 3600 in steps of 100, with 600 as the
            // default.
            nudInterval.Value = _weather.Interval;
            chkMergeImages.Checked = _weather.MergeAvatar;
            chkHideImage.Checked = _weather.HideImage;
            chkHideSender.Checked = _weather.HideSender;
            chkHideBody.Checked = _weather.HideBody;
            if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedItem = _weather.MergeAvatarPosition.GetDescription();
            if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedItem = _weather.MergeAvatarScale.GetDescription();

            // Selects the country by building a WeatherRegionInfo from the stored code, so a match
            // depends on how that type compares with the combo's items. A change of selection
            // fires cboCountry_SelectedIndexChanged, which reloads the cities.
            if ((cboCountry.Items.Count > 0) && (!string.IsNullOrEmpty(_weather.LastCountry)))
                cboCountry.SelectedItem = new WeatherRegionInfo(_weather.LastCountry);
        }
        /// <summary>
        /// Copies the controls into the source. Cities gets a new list in list box order, so for
        /// example the ids [5, 9] shown in reverse become [9, 5].
        /// </summary>
        private void GetPanel()
        {
            if (_weather == null) return;
            _weather.Name = txtName.Text;
            _weather.MessageFormat = txtMessageFormat.Text;
            _weather.Cities = new List<int>(); 
            for (int i = 0; i < listCities.Items.Count; i++)
            {
                var city = listCities.Items[i] as OpenWeatherMapCountryCity;
                if (city == null) continue;
                _weather.Cities.Add(city.Id);
                city = null;
            }
            // An enum property is overwritten only when its combo has a selection. Otherwise the
            // source keeps its value.
            if (cboMetric.SelectedItem != null)
                _weather.Metric = (MetricDegrees)EnumDescription.GetValue(typeof(MetricDegrees), Convert.ToString(cboMetric.SelectedItem));
            if (cboLanguage.SelectedItem != null)
                _weather.Language = (Language)EnumDescription.GetValue(typeof(Language), Convert.ToString(cboLanguage.SelectedItem));
            _weather.Interval = (int)nudInterval.Value;
            _weather.MergeAvatar = chkMergeImages.Checked;
            _weather.HideImage = chkHideImage.Checked;
            _weather.HideSender = chkHideSender.Checked;
            _weather.HideBody = chkHideBody.Checked;
            if (cboEnumAnchor.SelectedItem != null)
                _weather.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));
            if (cboEnumScale.SelectedItem != null)
                _weather.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));

            // LastCountry changes only when a non-empty country is selected, so with no selection
            // the previous code is kept.
            var country = WeatherRegionInfo.Empty;
            if (cboCountry.SelectedItem != null)
                country = cboCountry.SelectedItem as WeatherRegionInfo;
            if ((country != null) && (!country.IsNullOrEmpty()))
                _weather.LastCountry = country.Code;
            country = null;
        }
        #endregion

        #region Events
        /// <summary>
        /// Stores the full avatar on the source when one is held and shows a 16x16 copy on the
        /// button. Without a source, only the button image changes.
        /// </summary>
        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (cmdAvatar == null) return;
            using (OpenFileDialog OFD = new OpenFileDialog())
            {
                OFD.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|" +
                        "Tga files (*.tga)|*.TGA|" +
                        "Flash Swf files (*.swf)|*.SWF|" +
                        "Bitmap files (*.bmp)|*.BMP|" +
                        "Jpeg files (*.jpg)|*.JPG;*.JPEG|" +
                        "Gif files (*.gif)|*.GIF|" +
                        "Png files (*.png)|*.PNG|" +
                        "Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|" +
                        "Ico files (*.ico)|*.ICO|" +
                        "Wmf files (*.wmf)|*.WMF|" +
                        "Emf files (*.emf)|*.EMF|" +
                        "Exif files (*.exif)|*.EXIF";
                OFD.FilterIndex = 0;
                if (OFD.ShowDialog() == DialogResult.OK)
                {
                    if (!string.IsNullOrEmpty(OFD.FileName))
                    {
                        if (_weather != null)
                            _weather.Avatar = PluginSingleton.GetAvatar(OFD.FileName);
                        cmdAvatar.Values.Image = PluginSingleton.GetAvatar(OFD.FileName, 16, 16);
                    }
                }
            }
        }
        /// <summary>
        /// Logs a warning that carries this control's Name when the input checks fail.
        /// </summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            if (!Test()) // test
                LoggerFactory.Instance.AddLog(
                    new STRUCT_Log(System.DateTime.Now, ENUM_LogType.WARNING, Name + " test connection failed."));
        }
        /// <summary>
        /// Appends the chosen field text to the end of the message format with no separator.
        /// </summary>
        private void cmdAddFields_Click(object sender, EventArgs e)
        {
            if (cboFields.SelectedIndex < 0) return;
            txtMessageFormat.Text += Convert.ToString(cboFields.SelectedItem);
        }
        /// <summary>
        /// Replaces the city combo with the selected country's cities and selects the first one.
        /// </summary>
        private void cboCountry_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cboCountry.SelectedIndex < 0) return;
            cboCity.Items.Clear();
            WeatherRegionInfo selected = cboCountry.SelectedItem as WeatherRegionInfo;
            if (selected == null) return;
            cboCity.Items.AddRange(OpenWeatherMapManagerSingleton.Instance.GetCities(selected.Code).ToArray());
            selected = null;
            if (cboCity.Items.Count > 0) cboCity.SelectedIndex = 0;
        }
        /// <summary>
        /// Adds the selected city without checking for duplicates, so a city added twice is stored
        /// twice by GetPanel.
        /// </summary>
        private void cmdAddCity_Click(object sender, EventArgs e)
        {
            if (cboCity.SelectedIndex < 0) return;
            var city = cboCity.SelectedItem as OpenWeatherMapCountryCity;
            if (city == null) return;
            listCities.Items.Add(city);
            city = null;
        }
        private void cmdRemoveCity_Click(object sender, EventArgs e)
        {
            if (listCities.SelectedIndex < 0) return;
            listCities.Items.RemoveAt(listCities.SelectedIndex);
        }
        /// <summary>
        /// Swaps the selected city with the one above it and keeps it selected, so for example
        /// index 2 becomes index 1. The top item stays where it is.
        /// </summary>
        private void cmdMoveUp_Click(object sender, EventArgs e)
        {
            if (listCities.SelectedIndex < 0) return;
            int old = listCities.SelectedIndex;
            if (old == 0) return;
            var city = listCities.SelectedItem as OpenWeatherMapCountryCity;
            if (city == null) return;
            listCities.Items.RemoveAt(old);
            listCities.Items.Insert(old - 1, city);
            listCities.SelectedItem = city;
            city = null;
        }
        /// <summary>
        /// Mirror of cmdMoveUp_Click: the selected city moves one place down, and the last item
        /// stays where it is.
        /// </summary>
        private void cmdMovweDown_Click(object sender, EventArgs e)
        {
            if (listCities.SelectedIndex < 0) return;
            int old = listCities.SelectedIndex;
            if (old == listCities.Items.Count - 1) return;
            var city = listCities.SelectedItem as OpenWeatherMapCountryCity;
            if (city == null) return;
            listCities.Items.RemoveAt(old);
            listCities.Items.Insert(old + 1, city);
            listCities.SelectedItem = city;
            city = null;
        }
        #endregion

        #region Translation
        /// <summary>
        /// Caption setters registered in InitializeLanguage. Each one translates the key it
        /// receives and writes the result to its control.
        /// </summary>
        private void SetMessageFormatLabel(string x) => lblMessageFormat.Values.Text = Translator.Instance.T(x);
        private void SetIntervalLabel(string x) => lblInterval.Values.Text = Translator.Instance.T(x);
        private void SetMetricLabel(string x) => lblMetric.Values.Text = Translator.Instance.T(x);
        private void SetLanguageLabel(string x) => lblLanguage.Values.Text = Translator.Instance.T(x);
        private void SetNameLabel(string x) => lblName.Values.Text = Translator.Instance.T(x);
        private void SetAttentionLabel(string x) => lblAttention.Values.Text = Translator.Instance.T(x);
        private void SetTestButton(string x) => cmdTest.Text = Translator.Instance.T(x);
        private void SetMergeImagesCheck(string x) => chkMergeImages.Text = Translator.Instance.T(x);
        private void SetHideImageCheck(string x) => chkHideImage.Text = Translator.Instance.T(x);
        private void SetHideSenderCheck(string x) => chkHideSender.Text = Translator.Instance.T(x);
        private void SetHideBodyCheck(string x) => chkHideBody.Text = Translator.Instance.T(x);
        #endregion
    }
}
