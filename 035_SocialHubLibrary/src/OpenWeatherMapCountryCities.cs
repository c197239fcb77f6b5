/*
 * Parses tab-separated city text into an in-memory collection that answers lookups by name, id and
 * country code. The constructor skips the first line and turns each later line into a city with
 * OpenWeatherMapCountryCity.Create. It files each city in four places: the ordered list, a by-id
 * dictionary, a by-country-code dictionary of lists and a region-keyed map. Name searches scan the
 * ordered list or one country's list, while id, country and region queries read the indexes. The
 * indexes are built only in the constructor; the IList members change only the ordered list.
 */
namespace SocialHubLibrary
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using System.IO;

    /// <summary>
    /// A collection class to hold <see cref="OpenWeatherMapCountryCity"/> objects.
    /// </summary>
    public sealed class OpenWeatherMapCountryCities : System.Collections.Generic.IList<OpenWeatherMapCountryCity>
    {
        /// <summary>
        /// Shared by every instance and filled by LoadCountryCodes on the first construction; no
        /// other member of this class reads it.
        /// </summary>
        public static readonly Dictionary<string, string> CountryCodes = new Dictionary<string, string>();
        #region Member
        /// <summary>
        /// Every parsed row in file order, duplicate ids included; the IList members and the name
        /// searches work on this list.
        /// </summary>
        private List<OpenWeatherMapCountryCity> cities = null;
        /// <summary>
        /// Holds the first city seen for each id; a later row with the same id stays in the ordered
        /// list but is not reachable through GetCity.
        /// </summary>
        private Dictionary<int, OpenWeatherMapCountryCity> idCities = null;
        /// <summary>
        /// cities for country
        /// </summary>
        private Dictionary<string, List<OpenWeatherMapCountryCity>> ccCities = null;
        /// <summary>
        /// cities by region info
        /// </summary>
        private OpenWeatherMapRegionInfos riCities = null;
        #endregion
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="OpenWeatherMapCountryCities"/> class.
        /// </summary>
        public OpenWeatherMapCountryCities(string parse)
        {
            // Fills the static country table before any parsing; later instances find it non-empty
            // and skip the refill.
            LoadCountryCodes();

            this.cities = new List<OpenWeatherMapCountryCity>();
            this.idCities = new Dictionary<int, OpenWeatherMapCountryCity>();
            this.ccCities = new Dictionary<string, List<OpenWeatherMapCountryCity>>();
            this.riCities = new OpenWeatherMapRegionInfos();

            // Null or empty text, as passed by the parameterless constructor, leaves all four
            // collections empty rather than null.
            if (string.IsNullOrEmpty(parse)) return;

            // Any exception not handled per row ends parsing silently, keeping the cities already
            // added, and the object stays usable.
            try
            {
                // Splitting on '\n' alone leaves a trailing '\r' on each line of Windows-style
                // text; Create trims the name and the country code, so the '\r' does not reach the
                // stored values.
                string[] lines = parse.Split('\n');
                if (lines == null) return;
                // Starts at 1, so the first line is never parsed, whatever it holds.
                for (int i = 1; i < lines.Length; i++)
                {
                    OpenWeatherMapCountryCity city = null;
                    // A row whose id or coordinates do not convert is skipped, and the rows after
                    // it are still read.
                    try { city = OpenWeatherMapCountryCity.Create(lines[i]); }
                    catch (FormatException) { continue; }
                    catch (OverflowException) { continue; }
                    // Create returns null for empty lines or for rows without exactly five tab
                    // fields, such as the empty string after a final '\n'.
                    if (city == null) continue;

                    // All city
                    this.cities.Add(city);

                    // By ID
                    if (!this.idCities.ContainsKey(city.Id))
                        this.idCities.Add(city.Id, city);

                    // By Country Code
                    if (!this.ccCities.ContainsKey(city.CountryCode))
                        this.ccCities.Add(city.CountryCode, new List<OpenWeatherMapCountryCity>());
                    // Each country's list keeps file order; GetCityByCountryCode sorts a copy by
                    // name when asked.
                    this.ccCities[city.CountryCode].Add(city);

                    // By Region Info
                    WeatherRegionInfo reg = new WeatherRegionInfo(city.CountryCode);
                    // Region indexing comes last, so a city whose code yields no region info is
                    // still in the list, the id index and the country index.
                    if (reg == null || reg.IsNullOrEmpty()) continue;

                    // The key gets an empty list once, and every later city with that key is
                    // appended to it.
                    if (!this.riCities.ContainsKey(reg))
                        this.riCities.Add(reg, new List<OpenWeatherMapCountryCity>());
                    this.riCities[reg].Add(city);

                    reg = null;
                    city = null;
                }
                lines = null;
            }
            catch { }
        }

        /// <summary>
        /// Produces an empty collection with the country table filled; the manager uses it when no
        /// source text is available.
        /// </summary>
        public OpenWeatherMapCountryCities() : this(string.Empty) { }
        #endregion

        internal void LoadCountryCodes()
        {
            // The count check makes the fill run once per process; without it a second instance
            // would throw on the first duplicate key passed to Dictionary.Add.
            if (CountryCodes.Count > 0) return;

            CountryCodes.Add("AF", "Afghanistan");
            CountryCodes.Add("AL", "Albania");
            CountryCodes.Add("DZ", "Algeria");
            CountryCodes.Add("AS", "American Samoa");
            CountryCodes.Add("AD", "Andorra");
            CountryCodes.Add("AO", "Angola");
            CountryCodes.Add("AI", "Anguilla");
            CountryCodes.Add("AQ", "Antarctica");
            CountryCodes.Add("AG", "Antigua and Barbuda");
            CountryCodes.Add("AR", "Argentina");
            CountryCodes.Add("AM", "Armenia");
            CountryCodes.Add("AW", "Aruba");
            CountryCodes.Add("AU", "Australia");
            CountryCodes.Add("AT", "Austria");
            CountryCodes.Add("AX", "Åland Islands");
            CountryCodes.Add("AZ", "Azerbaijan");
            CountryCodes.Add("BS", "Bahamas, The");
            CountryCodes.Add("BH", "Bahrain");
            CountryCodes.Add("BD", "Bangladesh");
            CountryCodes.Add("BB", "Barbados");
            CountryCodes.Add("BY", "Belarus");
            CountryCodes.Add("BE", "Belgium");
            CountryCodes.Add("BL", "Saint-Barthélemy");
            CountryCodes.Add("BZ", "Belize");
            CountryCodes.Add("BJ", "Benin");
            CountryCodes.Add("BM", "Bermuda");
            CountryCodes.Add("BT", "Bhutan");
            CountryCodes.Add("BO", "Bolivia");
            CountryCodes.Add("BA", "Bosnia and Herzegovina");
            CountryCodes.Add("BQ", "BES Islands");
            CountryCodes.Add("BW", "Botswana");
            CountryCodes.Add("BV", "Bouvet Island");
            CountryCodes.Add("BR", "Brazil");
            CountryCodes.Add("IO", "British Indian Ocean Territory");
            CountryCodes.Add("BN", "Brunei");
            CountryCodes.Add("BG", "Bulgaria");
            CountryCodes.Add("BF", "Burkina Faso");
            CountryCodes.Add("BI", "Burundi");
            CountryCodes.Add("CI", "Côte d'Ivoire");
            CountryCodes.Add("KH", "Cambodia");
            CountryCodes.Add("CM", "Cameroon");
            CountryCodes.Add("CA", "Canada");
            CountryCodes.Add("CV", "Cape Verde");
            CountryCodes.Add("KY", "Cayman Islands");
            CountryCodes.Add("CF", "Central African Republic");
            CountryCodes.Add("TD", "Chad");
            CountryCodes.Add("CHA", "CHA Channel Islands");
            CountryCodes.Add("CL", "Chile");
            CountryCodes.Add("CN", "China");
            CountryCodes.Add("CX", "Christmas Island");
            CountryCodes.Add("CC", "Cocos (Keeling) Islands");
            CountryCodes.Add("CO", "Colombia");
            CountryCodes.Add("KM", "Comoros");
            CountryCodes.Add("CG", "Congo");
            CountryCodes.Add("CD", "Congo (DRC)");
            CountryCodes.Add("CK", "Cook Islands");
            CountryCodes.Add("CW", "Curaçao");
            CountryCodes.Add("CSI", "Coral Sea Islands");
            CountryCodes.Add("CR", "Costa Rica");
            CountryCodes.Add("HR", "Croatia");
            CountryCodes.Add("CU", "Cuba");
            CountryCodes.Add("CY", "Cyprus");
            CountryCodes.Add("CZ", "Czech Republic");
            CountryCodes.Add("DK", "Denmark");
            CountryCodes.Add("DJ", "Djibouti");
            CountryCodes.Add("DM", "Dominica");
            CountryCodes.Add("DO", "Dominican Republic");
            CountryCodes.Add("EC", "Ecuador");
            CountryCodes.Add("EH", "Western Sahara");
            CountryCodes.Add("EG", "Egypt");
            CountryCodes.Add("SV", "El Salvador");
            CountryCodes.Add("GQ", "Equatorial Guinea");
            CountryCodes.Add("ER", "Eritrea");
            CountryCodes.Add("EE", "Estonia");
            CountryCodes.Add("ET", "Ethiopia");
            CountryCodes.Add("FK", "Falkland Islands (Islas Malvinas)");
            CountryCodes.Add("FO", "Faroe Islands");
            CountryCodes.Add("FJ", "Fiji Islands");
            CountryCodes.Add("FI", "Finland");
            CountryCodes.Add("FR", "France");
            CountryCodes.Add("FX", "France, Metropolitan");
            CountryCodes.Add("GF", "French Guiana");
            CountryCodes.Add("PF", "French Polynesia");
            CountryCodes.Add("TF", "French Southern and Antarctic Lands");
            CountryCodes.Add("GA", "Gabon");
            CountryCodes.Add("GM", "Gambia, The");
            CountryCodes.Add("GE", "Georgia");
            CountryCodes.Add("DE", "Germany");
            CountryCodes.Add("GH", "Ghana");
            CountryCodes.Add("GI", "Gibraltar");
            CountryCodes.Add("GR", "Greece");
            CountryCodes.Add("GL", "Greenland");
            CountryCodes.Add("GD", "Grenada");
            CountryCodes.Add("GP", "Guadeloupe");
            CountryCodes.Add("GU", "Guam");
            CountryCodes.Add("GT", "Guatemala");
            CountryCodes.Add("GG", "GSY Guernsey");
            CountryCodes.Add("GN", "Guinea");
            CountryCodes.Add("GW", "Guinea-Bissau");
            CountryCodes.Add("GY", "Guyana");
            CountryCodes.Add("HT", "Haiti");
            CountryCodes.Add("HM", "Heard Island and McDonald Islands");
            CountryCodes.Add("HN", "Honduras");
            CountryCodes.Add("HK", "Hong Kong SAR");
            CountryCodes.Add("HU", "Hungary");
            CountryCodes.Add("IS", "Iceland");
            CountryCodes.Add("IN", "India");
            CountryCodes.Add("ID", "Indonesia");
            CountryCodes.Add("IR", "Iran");
            CountryCodes.Add("IQ", "Iraq");
            CountryCodes.Add("IE", "Ireland");
            CountryCodes.Add("IL", "Israel");
            CountryCodes.Add("IT", "Italy");
            CountryCodes.Add("JM", "Jamaica");
            CountryCodes.Add("JP", "Japan");
            CountryCodes.Add("JE", "JSY Jersey");
            CountryCodes.Add("JO", "Jordan");
            CountryCodes.Add("KZ", "Kazakhstan");
            CountryCodes.Add("KE", "Kenya");
            CountryCodes.Add("KI", "Kiribati");
            CountryCodes.Add("KR", "Korea");
            CountryCodes.Add("KW", "Kuwait");
            CountryCodes.Add("KG", "Kyrgyzstan");
            CountryCodes.Add("LA", "Laos");
            CountryCodes.Add("LV", "Latvia");
            CountryCodes.Add("LB", "Lebanon");
            CountryCodes.Add("LS", "Lesotho");
            CountryCodes.Add("LR", "Liberia");
            CountryCodes.Add("LY", "Libya");
            CountryCodes.Add("LI", "Liechtenstein");
            CountryCodes.Add("LT", "Lithuania");
            CountryCodes.Add("LU", "Luxembourg");
            CountryCodes.Add("MO", "Macau SAR");
            CountryCodes.Add("MK", "Macedonia, Former Yugoslav Republic of");
            CountryCodes.Add("MG", "Madagascar");
            CountryCodes.Add("MW", "Malawi");
            CountryCodes.Add("MY", "Malaysia");
            CountryCodes.Add("MV", "Maldives");
            CountryCodes.Add("ML", "Mali");
            CountryCodes.Add("MT", "Malta");
            CountryCodes.Add("IM", "IOM Man, Isle of");
            CountryCodes.Add("MH", "Marshall Islands");
            CountryCodes.Add("MF", "Saint-Martin");
            CountryCodes.Add("MQ", "Martinique");
            CountryCodes.Add("MR", "Mauritania");
            CountryCodes.Add("MU", "Mauritius");
            CountryCodes.Add("YT", "Mayotte");
            CountryCodes.Add("MX", "Mexico");
            CountryCodes.Add("FM", "Micronesia");
            CountryCodes.Add("MD", "Moldova");
            CountryCodes.Add("MC", "Monaco");
            CountryCodes.Add("MN", "Mongolia");
            CountryCodes.Add("MS", "Montserrat");
            CountryCodes.Add("MA", "Morocco");
            CountryCodes.Add("ME", "Montenegró");
            CountryCodes.Add("MZ", "Mozambique");
            CountryCodes.Add("MM", "Myanmar");
            CountryCodes.Add("NA", "Namibia");
            CountryCodes.Add("NR", "Nauru");
            CountryCodes.Add("NP", "Nepal");
            CountryCodes.Add("AN", "Netherlands Antilles");
            CountryCodes.Add("NL", "Netherlands, The");
            CountryCodes.Add("NC", "New Caledonia");
            CountryCodes.Add("NZ", "New Zealand");
            CountryCodes.Add("NI", "Nicaragua");
            CountryCodes.Add("NE", "Niger");
            CountryCodes.Add("NG", "Nigeria");
            CountryCodes.Add("NU", "Niue");
            CountryCodes.Add("NF", "Norfolk Island");
            CountryCodes.Add("KP", "North Korea");
            CountryCodes.Add("MP", "Northern Mariana Islands");
            CountryCodes.Add("NO", "Norway");
            CountryCodes.Add("OM", "Oman");
            CountryCodes.Add("PK", "Pakistan");
            CountryCodes.Add("PW", "Palau");
            CountryCodes.Add("PA", "Panama");
            CountryCodes.Add("PG", "Papua New Guinea");
            CountryCodes.Add("PY", "Paraguay");
            CountryCodes.Add("PE", "Peru");
            CountryCodes.Add("PH", "Philippines");
            CountryCodes.Add("PN", "Pitcairn Islands");
            CountryCodes.Add("PL", "Poland");
            CountryCodes.Add("PT", "Portugal");
            CountryCodes.Add("PR", "Puerto Rico");
            CountryCodes.Add("PS", "Palestine");
            CountryCodes.Add("QA", "Qatar");
            CountryCodes.Add("RE", "Reunion");
            CountryCodes.Add("RO", "Romania");
            CountryCodes.Add("RS", "Republika Srbija");
            CountryCodes.Add("RU", "Russia");
            CountryCodes.Add("RW", "Rwanda");
            CountryCodes.Add("ST", "São Tomé and Príncipe");
            CountryCodes.Add("WS", "Samoa");
            CountryCodes.Add("SM", "San Marino");
            CountryCodes.Add("SA", "Saudi Arabia");
            CountryCodes.Add("SN", "Senegal");
            CountryCodes.Add("YU", "Serbia and Montenegro");
            CountryCodes.Add("SC", "Seychelles");
            CountryCodes.Add("SL", "Sierra Leone");
            CountryCodes.Add("SG", "Singapore");
            CountryCodes.Add("SK", "Slovakia");
            CountryCodes.Add("SI", "Slovenia");
            CountryCodes.Add("SB", "Solomon Islands");
            CountryCodes.Add("SO", "Somalia");
            CountryCodes.Add("SX", "Sint Maarten");
            CountryCodes.Add("SS", "South Sudan");
            CountryCodes.Add("ZA", "South Africa");
            CountryCodes.Add("GS", "South Georgia and the South Sandwich Islands");
            CountryCodes.Add("ES", "Spain");
            CountryCodes.Add("LK", "Sri Lanka");
            CountryCodes.Add("SH", "St. Helena");
            CountryCodes.Add("KN", "St. Kitts and Nevis");
            CountryCodes.Add("LC", "St. Lucia");
            CountryCodes.Add("PM", "St. Pierre and Miquelon");
            CountryCodes.Add("VC", "St. Vincent and the Grenadines");
            CountryCodes.Add("SD", "Sudan");
            CountryCodes.Add("SR", "Suriname");
            CountryCodes.Add("SJ", "Svalbard and Jan Mayen");
            CountryCodes.Add("SZ", "Swaziland");
            CountryCodes.Add("SE", "Sweden");
            CountryCodes.Add("CH", "Switzerland");
            CountryCodes.Add("SY", "Syria");
            CountryCodes.Add("TJ", "Tajikistan");
            CountryCodes.Add("TZ", "Tanzania");
            CountryCodes.Add("TH", "Thailand");
            CountryCodes.Add("TL", "Timor Est");
            CountryCodes.Add("TP", "Timor-Leste");
            CountryCodes.Add("TG", "Togo");
            CountryCodes.Add("TK", "Tokelau");
            CountryCodes.Add("TO", "Tonga");
            CountryCodes.Add("TT", "Trinidad and Tobago");
            CountryCodes.Add("TN", "Tunisia");
            CountryCodes.Add("TR", "Turkey");
            CountryCodes.Add("TM", "Turkmenistan");
            CountryCodes.Add("TC", "Turks and Caicos Islands");
            CountryCodes.Add("TV", "Tuvalu");
            CountryCodes.Add("TW", "Taipei");
            CountryCodes.Add("UM", "U.S. Minor Outlying Islands");
            CountryCodes.Add("UG", "Uganda");
            CountryCodes.Add("UA", "Ukraine");
            CountryCodes.Add("AE", "United Arab Emirates");
            CountryCodes.Add("GB", "United Kingdom");
            CountryCodes.Add("US", "United States");
            CountryCodes.Add("UY", "Uruguay");
            CountryCodes.Add("UZ", "Uzbekistan");
            CountryCodes.Add("VU", "Vanuatu");
            CountryCodes.Add("VA", "Vatican City");
            CountryCodes.Add("VE", "Venezuela");
            CountryCodes.Add("VN", "Viet Nam");
            CountryCodes.Add("VI", "Virgin Islands");
            CountryCodes.Add("VG", "Virgin Islands, British");
            CountryCodes.Add("WF", "Wallis and Futuna");
            CountryCodes.Add("YE", "Yemen");
            CountryCodes.Add("XK", "Kosovo");
            CountryCodes.Add("ZM", "Zambia");
            CountryCodes.Add("ZW", "Zimbabwe");
        }

        #region IList
        /// <summary>
        /// A null item gives -1 without searching; otherwise List.IndexOf compares by reference,
        /// since the city class does not override Equals.
        /// </summary>
        public int IndexOf(OpenWeatherMapCountryCity item)
        {
            if (this.cities == null) return -1;
            if (item == null) return -1;
            return this.cities.IndexOf(item);
        }

        /// <summary>
        /// Null items are ignored, as in Add; only the ordered list changes, so GetCity and the
        /// country and region lookups keep the constructor's data.
        /// </summary>
        public void Insert(int index, OpenWeatherMapCountryCity item)
        {
            if (this.cities == null) return;
            if (item == null) return;
            this.cities.Insert(index, item);
        }

        public void RemoveAt(int index)
        {
            if (this.cities == null) return;
            // A city removed here stays in the id, country and region indexes, so GetCity can
            // still return it.
            this.cities.RemoveAt(index);
        }

        public OpenWeatherMapCountryCity this[int index]
        {
            get
            {
                if (this.cities == null) return null;
                return this.cities[index];
            }
            set
            {
                if (this.cities == null) return;
                this.cities[index] = value;
            }
        }

        /// <summary>
        /// A city added here is found by GetCityId, and by FindCityId or FindCity without a country
        /// code, but not by GetCity, GetCityByCountryCode with a code, GetCountryCodes or
        /// GetRegionInfo.
        /// </summary>
        public void Add(OpenWeatherMapCountryCity item)
        {
            if (this.cities == null) return;
            if (item == null) return;
            this.cities.Add(item);
        }

        public void Clear()
        {
            if (this.cities == null) return;
            this.cities.Clear();
        }

        public bool Contains(OpenWeatherMapCountryCity item)
        {
            if (this.cities == null) return false;
            if (item == null) return false;
            return this.cities.Contains(item);
        }

        public void CopyTo(OpenWeatherMapCountryCity[] array, int arrayIndex)
        {
            if (this.cities == null) return;
            if (array == null) return;
            this.cities.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Counts the ordered list, including duplicate ids and cities added after construction.
        /// </summary>
        public int Count
        {
            get
            {
                if (this.cities == null) return -1;
                return this.cities.Count;
            }
        }

        public bool IsReadOnly
        {
            get
            {
                if (this.cities == null) return true;
                return false;
            }
        }

        public bool Remove(OpenWeatherMapCountryCity item)
        {
            if (this.cities == null) return false;
            if (item == null) return false;
            return this.cities.Remove(item);
        }

        /// <summary>
        /// Enumerates the live list, so adding or removing cities during a foreach makes List's
        /// enumerator throw.
        /// </summary>
        public System.Collections.Generic.IEnumerator<OpenWeatherMapCountryCity> GetEnumerator()
        {
            if (this.cities == null) return null;
            return this.cities.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            if (this.cities == null) return null;
            return this.cities.GetEnumerator();
        }
        #endregion

        /// <summary>
        /// Scans in list order and returns the id of the first city whose name equals sName
        /// ignoring case and, when sCC is given, whose country code also matches ignoring case;
        /// returns -1 when nothing matches. Example: ("paris", "fr") finds a row named "Paris" with
        /// code "FR".
        /// </summary>
        public int GetCityId(string sName, string sCC)
        {
            int id = -1;

            if (this.cities == null) return id;
            if (string.IsNullOrEmpty(sName)) return id;

            foreach (OpenWeatherMapCountryCity c in this.cities)
            {
                if (c == null) continue;
                if (string.IsNullOrEmpty(sCC))
                {
                    if (string.Compare(c.Name, sName, true) != 0) continue;
                }
                else
                {
                    if (string.Compare(c.Name, sName, true) != 0 || string.Compare(c.CountryCode, sCC, true) != 0) continue;
                }

                id = c.Id;
                break;
            }

            return id;
        }

        /// <summary>
        /// A looser search than GetCityId: a name also matches when it starts with the search text,
        /// and sName may hold several candidate names on separate lines, any one of which can
        /// match. Returns the first hit's id in list order, or -1.
        /// </summary>
        public int FindCityId(string sName, string sCC)
        {
            int id = -1;

            if (this.cities == null) return id;
            if (string.IsNullOrEmpty(sName)) return id;

            // Splits on Environment.NewLine, so on Windows only "\r\n" separates candidates; two
            // or more non-empty parts switch to the any-part search.
            string[] names = sName.Split(new string[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
            bool findPart = names != null && names.Length > 1;

            List<OpenWeatherMapCountryCity> ccList = this.cities;
            // Unlike GetCityId, the country code here is a dictionary key matched
            // case-sensitively: "fr" finds nothing when the rows use "FR".
            if (!string.IsNullOrEmpty(sCC))
            {
                if (this.ccCities == null) return id;
                if (!this.ccCities.ContainsKey(sCC)) return id;

                ccList = this.ccCities[sCC];
                if (ccList == null) return id;
            }

            foreach (OpenWeatherMapCountryCity c in ccList)
            {
                if (c == null) continue;
                if (findPart)
                {
                    bool findOne = false;
                    for (int i = 0; i < names.Length; i++)
                    {
                        string n = names[i];
                        if (string.Compare(c.Name, n, true) != 0)
                        {
                            // The exact comparison ignores case, but StartsWith is case-sensitive
                            // and culture-sensitive: "Lon" matches "London" as a prefix, while
                            // "lon" does not.
                            if (!c.Name.StartsWith(n)) continue;
                        }

                        findOne = true;
                        break;
                    }

                    if (!findOne) continue;
                }
                else
                {
                    // With a single part the whole sName is compared, not names[0], so any newline
                    // left in it takes part in the match.
                    if (string.Compare(c.Name, sName, true) != 0)
                    {
                        if (!c.Name.StartsWith(sName)) continue;
                    }
                }

                id = c.Id;
                break;
            }

            return id;
        }

        /// <summary>
        /// Matches like FindCityId, but candidate words are separated by spaces and the city itself
        /// is returned, or null. Example: "Rio de Janeiro" becomes "Rio", "de" and "Janeiro", and
        /// the first city in list order that equals or starts with any of these words is returned.
        /// The result therefore depends on row order.
        /// </summary>
        public OpenWeatherMapCountryCity FindCity(string sName, string sCC)
        {
            OpenWeatherMapCountryCity city = null;

            if (this.cities == null) return city;
            if (string.IsNullOrEmpty(sName)) return city;

            string[] names = sName.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
            bool findPart = names != null && names.Length > 1;

            List<OpenWeatherMapCountryCity> ccList = this.cities;
            if (!string.IsNullOrEmpty(sCC))
            {
                if (this.ccCities == null) return city;
                if (!this.ccCities.ContainsKey(sCC)) return city;

                ccList = this.ccCities[sCC];
                if (ccList == null) return city;
            }

            foreach (OpenWeatherMapCountryCity c in ccList)
            {
                if (c == null) continue;
                if (findPart)
                {
                    bool findOne = false;
                    for (int i = 0; i < names.Length; i++)
                    {
                        string n = names[i];
                        if (string.Compare(c.Name, n, true) != 0)
                        {
                            if (!c.Name.StartsWith(n)) continue;
                        }

                        findOne = true;
                        break;
                    }
                    if (!findOne) continue;
                }
                else
                {
                    if (string.Compare(c.Name, sName, true) != 0)
                    {
                        if (!c.Name.StartsWith(sName)) continue;
                    }
                }

                city = c;
                break;
            }

            return city;
        }

        /// <summary>
        /// Looks the id up in the dictionary; returns null for an unknown id and the first-parsed
        /// city when the source repeated an id.
        /// </summary>
        public OpenWeatherMapCountryCity GetCity(int id)
        {
            OpenWeatherMapCountryCity city = null;

            if (this.idCities == null) return city;
            if (!this.idCities.ContainsKey(id)) return city;

            city = this.idCities[id];
            return city;
        }

        /// <summary>
        /// With no code, returns the ordered list itself rather than a copy, so changes made by the
        /// caller alter this collection. With a code, builds a new list sorted by name on each
        /// call; an unknown or differently cased code gives an empty list.
        /// </summary>
        public List<OpenWeatherMapCountryCity> GetCityByCountryCode(string sCC)
        {
            List<OpenWeatherMapCountryCity> list = new List<OpenWeatherMapCountryCity>();

            if (string.IsNullOrEmpty(sCC))
            {
                if (this.cities == null) return list;
                list = this.cities;
            }
            else
            {
                if (this.ccCities == null) return list;
                if (!this.ccCities.ContainsKey(sCC)) return list;
                // OrderBy is stable and uses the current culture's string order, so cities with
                // equal names keep their file order.
                list = this.ccCities[sCC].OrderBy(o => o.Name).ToList();
            }

            return list;
        }

        /// <summary>
        /// The codes come from the parsed rows, not from the static country table, and are returned
        /// as a fresh sorted copy.
        /// </summary>
        public List<string> GetCountryCodes()
        {
            List<string> list = new List<string>();

            if (this.ccCities == null) return list;

            list = new List<string>(this.ccCities.Keys);
            list.Sort();
            return list;
        }

        /// <summary>
        /// Returns the region keys collected during parsing as a new list sorted by
        /// WeatherRegionInfo's default ordering; the list is empty when parsing indexed no regions.
        /// </summary>
        public List<WeatherRegionInfo> GetRegionInfo()
        {
            List<WeatherRegionInfo> regionInfos = new List<WeatherRegionInfo>();

            if (this.riCities == null) return regionInfos;

            regionInfos = new List<WeatherRegionInfo>(this.riCities.Keys);
            regionInfos.Sort();
            return regionInfos;
        }
    }
}
