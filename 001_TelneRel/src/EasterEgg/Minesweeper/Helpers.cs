/*
 * Turns Base64 text into System.Drawing images and keeps a set of Base64 strings as static fields.
 * StringToImage decodes the text to bytes, wraps them in a MemoryStream and lets Image.FromStream
 * build the image, and the stream is disposed when the using block ends. The fields are plain
 * readonly strings, so each call to StringToImage decodes afresh and returns a new Image, which is
 * IDisposable and belongs to the caller.
 */
using System;
using System.Drawing;
using System.IO;

namespace TelneRel.EasterEgg.Minesweeper
{
    internal static class Helpers
    {
        #region PUBLIC METHODS
        /// <summary>
        /// Null input makes Convert.FromBase64String throw ArgumentNullException, and text that is
        /// not valid Base64 throws FormatException; bytes that GDI+ cannot read as an image make
        /// Image.FromStream throw ArgumentException. Nothing is caught here, so each exception
        /// reaches the caller.
        /// </summary>
        public static Image StringToImage(string imageString)
        {
            // Starts as null, but it is either assigned or an exception leaves the method, so the
            // returned value is never null.
            Image i = null;
            // Decoding happens before the stream is opened, so bad text fails without a stream
            // being created.
            byte[] barr = Convert.FromBase64String(imageString);
            using (MemoryStream ms = new MemoryStream(barr))
            {
                i = Image.FromStream(ms);
            }
            return i;
        }
        #endregion

        #region PUBLIC MEMBERS
        /// <summary>
        /// Each field below holds Base64 text of the kind StringToImage decodes; the class never
        /// reads them itself. Readonly stops the reference from being reassigned and strings are
        /// immutable, so the values cannot change at run time.
        /// </summary>
        public static readonly String Zero = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAACJJREFUOE9jaGlqIQmBNBw7fIx4NKqBGDSqgRhEaw2HjwEAD9M3REj367MAAAAASUVORK5CYII=";
        public static readonly String One = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAAEJJREFUOE9jaGlqIQmBNBw7fIx4RD0NDAz/gQhNEIiwa4CoJlYDXDVRGpBVE6UBgoa2BrhSZISigFINBBGtNRw+BgCAhALEvwbLAgAAAABJRU5ErkJggg==";
        public static readonly String Two = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQBAMAAADt3eJSAAAABGdBTUEAALGPC/xhBQAAADBQTFRFAIIAhIKExsPGAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAF43jmQAAAAlwSFlzAAAOwgAADsIBFShKgAAAADlJREFUGNNjEIQCBiElCEBmMAABiKEAYjCBGUAuE1QNjAFRA6KZoLqYlCC6mJSU0LRDGVjsAgElJQD++AsLn3v/8wAAAABJRU5ErkJggg==";
        public static readonly String Three = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAAFJJREFUOE+1j0sKACAIBT17dDPBa5VtXmHSBwtm5ZtZSDnlK1ogLOfEgkLkAkHpgZEMqwCbe9z8cBRAAuP6IhiZm8DT2FycQDESgKBsfpj5HbBUJsXglXRGXrUAAAAASUVORK5CYII=";
        public static readonly String Four = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAAEVJREFUOE9jaGlqIQmBNBw7fIx4RLEGBoYWCEJjIxRQpAFNBRoXKki+BkxpTBGQIKYGrGhANGAiTNUgQWpqwIporeHwMQABEsDfBFWSbAAAAABJRU5ErkJggg==";
        public static readonly String Five = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAAENJREFUOE9jaGlqIQmBNBw7fIx4RIGGFgYGPIiqGuByWBE1NGAiuGogosAPWBFVNcDlsCLSNMBVAxEBJ2EiWms4fAwAaai5s2+9uT0AAAAASUVORK5CYII=";
        public static readonly String Six = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAAFBJREFUOE9jaGlqIQmBNBw7fIx4RJkGBqCN2BBcAUgNXAOaIjSETwNcDqsgAQ2YiCgnwVWDlA20HzAFKXASiIOhDoLgCkBqkDUQg2it4fAxAFGQ1YniUoEGAAAAAElFTkSuQmCC";
        public static readonly String Seven = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAAE5JREFUOE+1z8EJACAMQ1FnFzcTOpfxImhjbVHhnUo+Yiq5hPRAqvhdBHjM8CLQYgFdAw92azgEyx1IMNauwF7DFBzXwINx0finDb+DKg1fHfdXlJPDKAAAAABJRU5ErkJggg==";
        public static readonly String Eight = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQBAMAAADt3eJSAAAABGdBTUEAALGPC/xhBQAAADBQTFRFAAAAhIKExsPGAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAAFyO7ugAAAAlwSFlzAAAOwgAADsIBFShKgAAAAC9JREFUGNNjEIQCBiElCEBmMAABiKEAYjCBGUAuCgOuBkkxuhq4doRiTLtAQEkJANJkCn3AJ8/VAAAAAElFTkSuQmCC";
        public static readonly String Unknown = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAAC9JREFUOE9j+E8KOHb4GAkagKpbmlqgGoAcggioelQDQTTCNcA5xCAGklS3NLUAAMMBSkWxrZ5OAAAAAElFTkSuQmCC";
        public static readonly String Mine = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwgAADsIBFShKgAAAARFJREFUOE+Vkctqg0AUhqMiKHjFlSgIiaAiNM3GByx5FeMNL3sRFwFfQvAtXLjrn06wRqa0PfyL4cz/zbnM4fpx/ZcewHAf/i46UBSF4zi7JBEdyLLMsqxdkugbqKrq7XzO81wURUEQGIbB4Xg63pLk/XKhAFCSJLIsa5qmqurhK1iWdV2367rV81JBkqQgCJZlmaaJ47iV8YOAAqBvtAFgnudxHOEjAGK7gAfQNI1t26Zp4g4PG4ah6zqxkuB5HoYoip4AQTEuKjwtr7GvQE6YYZ11G6gZhiEF6Ps+jmMw2zpw+77fti0FqOsaXeKPMYCiKLBiv3BjGaT7PbBVmqa///RWZVl6nrdLEtGBH3UfPgFXDY4h3HLD5gAAAABJRU5ErkJggg==";

        public static readonly String Flag = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwQAADsEBuJFr7QAAAOlJREFUOE+V0MluwjAQBmDHV2RnlM1pTvTSB0V5orI4saGmVEoq2hcpBxBIICTWEUXpIpKQ0X/wjP7vYnJqMtlb1gBgO+7EV4BLbbB9A+RaffaeFwBz38+0Ku6YG+Cj312Bu221DhbZcI64aGP+g8lo9PXY3lN6JORAELBc6yqAmUq5EGIDsKN0jWBYB8zY5Dqd9rtLN5iB/a7qwHdejZnIwZPrvJjx73sp0FonSeI4jlJ1v6RShVXP8wCAUhqGoZSyCri+xzm3LItcBh+MMSFEKQiCwP47YNvRQ1QKqvMDiuWekEbtuBOfAV8IA7PCCvhAAAAAAElFTkSuQmCC";
        public static readonly String Wrong = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwQAADsEBuJFr7QAAAX9JREFUOE+VUk1Lw0AQ3U0oJLBtWkIPJYVCPTSh957Usz9A/RFeSkuPkkJIb0JP4h/ooWlJ6EmwiEGKUfGmF/+AZ9FTwQ98yYY1ShAcHsvszns7M7tDXMf9F2JBtIquz0Osf4NzYsHt6dm6Wn04PhGx+XzeaDTEFkAUHDDTDI+O+8aY0HieZxgG9wGcIwoO/FQA3AwGL5J04TiqqiqKQimF09xoLofDV1nm7B8CYNXtPhOyw5imaSSxLUpxy71tC863IAgCxljXMD417cnzZFneJAT6PUpNy8oRoG6UYVnWejJ5LxYPEvZukif7ALFgsVjU6/VarYYYLtZ13VWUD0IOEzasUCiA0Ol0UgGXzmYzZECYV3KUrPBhvzNwDz2gV87mlWCFvy1J7XY7RxCG4dK2BZvbviThle7G4xzB5WiE9476/UqlUiqV0Ey5XDZN86rXw7n401SQ/UtgOp1mfzo7B7EAU4U5EWzA9/1WqyW2AKLggJlmwFRlw7mIOavoCwulh3fVN5cgAAAAAElFTkSuQmCC";
        #endregion
    }
}
