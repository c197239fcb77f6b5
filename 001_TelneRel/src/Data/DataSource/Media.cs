/*
 * Plain holders for media metadata stored as strings. Media keeps title, author, year and code,
 * and Song adds album, kind and composer. Every property is a direct get and set with no checks,
 * so each stays null until assigned. InputDjPro fills a Song from file text and lays out its seven
 * fields as table columns.
 */
namespace TelneRel.Data.DataSource
{
    abstract class Media
    {
        protected Media()
        { }

        private string _sTitle;

        private string _sAuthor;

        private string _sYear;

        private string _sCode;

        public string sTitle
        {
            get { return _sTitle; }
            set { _sTitle = value; }
        }

        public string sAuthor
        {
            get { return _sAuthor; }
            set { _sAuthor = value; }
        }

        public string sYear
        {
            get { return _sYear; }
            set { _sYear = value; }
        }

        public string sCode
        {
            get { return _sCode; }
            set { _sCode = value; }
        }
    }

    class Song : Media
    {
        public Song()
        { }

        private string _sAlbum;

        private string _sKind;

        private string _sComposer;

        public string sAlbum
        {
            get { return _sAlbum; }
            set { _sAlbum = value; }
        }

        public string sKind
        {
            get { return _sKind; }
            set { _sKind = value; }
        }

        public string sComposer
        {
            get { return _sComposer; }
            set { _sComposer = value; }
        }
    }
}
