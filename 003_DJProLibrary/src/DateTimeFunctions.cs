using System;
using TelneRel.Extensions;
using TelneRel.Functions.Date;
using System.Globalization;

namespace DJProLibrary
{
    public static class DateTimeFunctions
    {
        #region Format 

        /// <summary>
        /// Converte una stringa nell'formato HHMM in HH:MM utilizzando il separatore di ora corrente.
        /// </summary>
        /// <param name="time"></param>
        /// <returns></returns>
        public static string ValidateTime(string time)
        {
            string separator = System.Globalization.DateTimeFormatInfo.CurrentInfo.TimeSeparator;
            return ValidateTime(time, separator);
        }

        /// <summary>
        /// Converte una stringa nell'formato HHMM in HH:MM utilizzando il separatore indicato.
        /// </summary>
        /// <param name="time"></param>
        /// <param name="separator"></param>
        /// <returns></returns>
        public static string ValidateTime(string time, string separator)
        {
            return ValidateTime(time, separator, "HHmm");
        }

        public static string ValidateTime(string time, string separator, string format)
        {
            // cambia tutti gli spazi in 0
            time = ValidateTime(time, '_', '0');
            // Tronca nel caso strano in cui ci siano più di 4 cifre
            if (time.Length > format.Length) time = time.Substring(0, format.Length);
            else time = time.PadLeft(format.Length, '0');
            // retta all'indietro i formati orari eccessivi
            if (time.Substring(0, 2).ToInt() > 23) time = "23" + time.Substring(2);
            if (time.Substring(2, 2).ToInt() > 59) time = time.Substring(0, 2) + "00" + time.Substring(4);
            if (format.Length >= 6) // (HHmmss) Aggiungi i secondi zero
            {
                // Seconds are the last two characters here because the length equals the format
                // length.
                if (time.Substring(4, 2).ToInt() > 59) time = time.Substring(0, time.Length - 2) + "00";
                time = time.Substring(0, 2) + separator + time.Substring(2, 2) + separator + time.Substring(4, 2);
            }
            else
            {
                time = time.Substring(0, 2) + separator + time.Substring(2, 2);
            }

            return time;
        }
        /// <summary>
        /// Cambia tutti i carattere non numerici (oldChar) nel carattere numerico newChar e restituisce la stringa. Successivamente strippa tutti i caratteri non numerici. E'utilizzato per sostituire gli spazi in zeri.
        /// </summary>
        /// <param name="time"></param>
        /// <param name="oldChar"></param>
        /// <param name="newChar"></param>
        /// <returns></returns>
        public static string ValidateTime(string time, char oldChar, char newChar)
        {
            time = time.Replace(oldChar, newChar);
            time = time.ExtractNumbers();
            return time;
        }
        #endregion
        #region HHmmss
        public static string ValidateTimeNoSep(string time)
        {
            return DateTimeFunctions.ValidateTime(time, '_', '0');
        }
        /// <summary>
        /// Converte il formato HHmmss nel totale dei secondi
        /// </summary>
        /// <param name="time"></param>
        /// <returns></returns>
        public static int ExtractSecondsFromHHMMSS(string time)
        {
            // Keeps the first six characters. "93000" becomes "093000", which is 9*3600 + 30*60 =
            // 34200.
            time = time.PadLeft(6, '0').Substring(0, 6);
            return (time.Substring(0, 2).ToInt() * 3600) + (time.Substring(2, 2).ToInt() * 60) + (time.Substring(4, 2).ToInt());
        }
        /// <summary>
        /// Converte il valore dei secondi in formato "HHmmss" (senza separatori)
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string ExtractHHMMSSFromSeconds(int value)
        {
            string strTime = LibDate.FormatHhMmSs(value);
            // Assumes LibDate returns "hh?mm?ss" with one-character separators at positions 2 and
            // 5.
            strTime = strTime.Substring(0, 2) + strTime.Substring(3, 2) + strTime.Substring(6, 2);
            strTime = strTime.PadLeft(6, '0').Substring(0, 6);
            return strTime;
        }

        public static string DoubleToHHMMSSDD(double dValue)
        {
            String sReturn = "";

            sReturn = LibDate.FormatHhMmSsMm(dValue);
            return sReturn;            
        }
        #endregion
        #region Date
        public static DateTime StringToDate(string text, string format)
        {
            DateTime newDate = DateTime.MinValue;
            if (format.Equals("yyyyMMdd", StringComparison.InvariantCultureIgnoreCase))
            {
                // Only "yyyyMMdd" is parsed. Any other format, or text shorter than eight
                // characters, gives DateTime.MinValue. An invalid month or day throws.
                if (text.Length >= 8) newDate = new DateTime(Convert.ToInt32(text.Substring(0, 4)), Convert.ToInt32(text.Substring(4, 2)), Convert.ToInt32(text.Substring(6, 2)));
            }
            return newDate;
        }
        #endregion
        #region Seconds
        public static string SecondsToString(double seconds, string format)
        {
            int intSec = (int)seconds;
            // Milliseconds are truncated, and the DD format keeps only the first two digits. For
            // example 3725.678 gives 01:02:05.67.
            int intMSec = (int)((seconds - intSec) * 1000);
            int intSeconds = intSec % 60;
            int totalMinutes = (intSec - intSeconds) / 60;
            int intMinutes = totalMinutes % 60;
            int intHours = (totalMinutes - intMinutes) / 60;
            CultureInfo current = System.Globalization.CultureInfo.CurrentCulture;
            string timeSeparator = current.DateTimeFormat.TimeSeparator;
            string decSeparator = current.NumberFormat.NumberDecimalSeparator;

            String retString = "";
            if (format == "HH:MM:SS.DD")
                retString = intHours.ToString("D2") + timeSeparator + intMinutes.ToString("D2") + timeSeparator + intSeconds.ToString("D2") + decSeparator + intMSec.ToString("D3").Substring(0, 2);
            else if (format == "HH:MM:SS")
                retString = intHours.ToString("D2") + timeSeparator + intMinutes.ToString("D2") + timeSeparator + intSeconds.ToString("D2");
            else if (format == "MM:SS")
                retString = totalMinutes.ToString("D2") + timeSeparator + intSeconds.ToString("D2");
            else
                retString = intHours.ToString("D2") + timeSeparator + intMinutes.ToString("D2") + timeSeparator + intSeconds.ToString("D2");
            return retString;
        }

        /// <summary>
        /// Fixed character positions are expected, so short text throws for the positional formats,
        /// except MM:SS, which is guarded. An unknown format returns 0.
        /// </summary>
        public static double StringToSeconds(string text, string format)
        {
            if (text == "0") return 0;

            int intSec = 0;
            int intMin = 0;
            int intHours = 0;
            double intMSec = 0;
            switch (format)
            {
                case "HH:MM:SS.DD":
                    intHours = text.Substring(0, 2).ToInt();
                    intMin = text.Substring(3, 2).ToInt();
                    intSec = text.Substring(6, 2).ToInt();
                    intMSec = text.Substring(9, 2).ToFloat() / 100F;
                    break;
                case "HH:MM:SS":
                    intHours = text.Substring(0, 2).ToInt();
                    intMin = text.Substring(3, 2).ToInt();
                    intSec = text.Substring(6, 2).ToInt();
                    break;
                case "HH:MM":
                    intHours = text.Substring(0, 2).ToInt();
                    intMin = text.Substring(3, 2).ToInt();
                    break;
                case "MM:SS":
                    if (text.Length >= 5)
                    {
                        intMin = text.Substring(0, 2).ToInt();
                        intSec = text.Substring(3, 2).ToInt();
                    }
                    break;
                case "MMSS.DD":
                    double dVal = text.ToDouble();
                    // The number is reformatted as mmss.dd. For example 125.5 becomes "0125.50",
                    // giving 1 min 25 s + 0.5 = 85.5.
                    text = dVal.ToString("0000.00");
                    intMin = text.Substring(0, 2).ToInt();
                    intSec = text.Substring(2, 2).ToInt();
                    intMSec = text.Substring(5, 2).ToFloat() / 100F;
                    break;
                case "HHMMSSDD":
                    intHours = text.Substring(0, 2).ToInt();
                    intMin = text.Substring(2, 2).ToInt();
                    intSec = text.Substring(4, 2).ToInt();
                    intMSec = text.Substring(6, 2).ToFloat() / 100F;
                    break;
            }

            double totalSeconds = (intHours * 3600) + (intMin * 60) + intSec + intMSec;
            return totalSeconds;
        }
        /// <summary>
        /// The fps value is treated as a frame count. 50 frames at 25 fps give 50 * 40 ms = 2000
        /// ms. A non-positive rate returns the input unchanged.
        /// </summary>
        public static int ConvertFPSToMs(double fps, double frameRate)
        {
            if (frameRate <= 0) return (int)fps;
            return (int)(fps * ((1.0 / frameRate) * 1000));
        }
        public static double ConvertMsToFPS(int ms, double frameRate)
        {
            if (frameRate <= 0) return ms;
            return ms / ((1.0 / frameRate) * 1000);
        }

        /// <summary>
        /// Ritorna la corrente stringa di separatore ora. Attenzione non viene sanitizzato 
        /// </summary>
        /// <returns></returns>
        public static string GetTimeSeparator()
        {
            CultureInfo current = System.Globalization.CultureInfo.CurrentCulture;
            return current.DateTimeFormat.TimeSeparator;
        }

        /// <summary>
        /// Estrae i soli caratteri numerici e li completa a sinistra con zeri fino a 6 cifre
        /// </summary>
        /// <param name="text"></param>
        /// <returns></returns>
        public static string FormatHHMMSSNoSep(string text)
        {
            text = text.ExtractNumbers();
            text = text.PadLeft(6, '0');
            return text;
       }
        /// <summary>
        /// Converte una stringa nell'formato HHMM in HH:mm 
        /// </summary>
        /// <param name="hhmm"></param>
        /// <returns></returns>
        public static string FormatHHMM(string hhmm)
        {
           // Text already containing the current separator after its first character is returned
           // as it is.
           if (hhmm.IndexOf(DateTimeFunctions.GetTimeSeparator()) > 0) return hhmm; // è già formattato
            // controlla che siano effettivamente le ore e non un secondo buttato in uno slot non utilizzato
            hhmm = ("0000" + hhmm.ToInt().ToString()).Right(4);
            if (hhmm.Left(2).ToInt() > 23) hhmm = "23" + hhmm.Substring(2); // mancata tolleranza per cambio ora legale nel rientro di default
            if (hhmm.Right(2).ToInt() > 59) hhmm = hhmm.Left(2)+"59"; 

            hhmm = hhmm.Left(2) + DateTimeFunctions.GetTimeSeparator() + hhmm.Right(2);
 
            return hhmm;
        }
        /// <summary>
        /// Converte una stringa nell'formato HHMMSS in HH:MM:SS utilizzando il separatore di ora corrente
        /// </summary>
        /// <param name="hhmmss"></param>
        /// <returns></returns>
        public static string FormatHHMMSS(string hhmmss)
        {
            if (hhmmss.IndexOf(DateTimeFunctions.GetTimeSeparator()) > 0) return hhmmss; // è già formattato
            // Works the same as FormatHHMM with six digits. Minutes over 59 are set to "59" while
            // the seconds are kept.
            hhmmss = ("000000" + hhmmss.ToInt().ToString()).Right(6);
            if (hhmmss.Left(2).ToInt() > 23) hhmmss = "23" + hhmmss.Substring(2); // mancata tolleranza per cambio ora legale nel rientro di default
            if (hhmmss.Substring(2,2).ToInt() > 59) hhmmss = hhmmss.Left(2) + "59"+hhmmss.Right(2);
            if (hhmmss.Right(2).ToInt() > 59) hhmmss = hhmmss.Left(4) + "59";
            hhmmss = hhmmss.Left(2) + DateTimeFunctions.GetTimeSeparator() + hhmmss.Substring(2, 2) + DateTimeFunctions.GetTimeSeparator() + hhmmss.Right(2);

            return hhmmss;
        }
        #endregion
    }
}
