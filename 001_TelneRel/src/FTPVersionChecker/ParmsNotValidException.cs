/*
 * Exception that carries the name and value of the first invalid setting found by the version
 * checkers' CheckParms.
 */
using System;

namespace TelneRel.FTPVersionChecker
{
    public class ParmsNotValidException : Exception
    {
        public string ParmsName { get; set; }
        public string ParmsValue { get; set; }

        public ParmsNotValidException(string parmsName, string parmsValue)
        {
            this.ParmsName = parmsName;
            this.ParmsValue = parmsValue;
        }
    }
}
