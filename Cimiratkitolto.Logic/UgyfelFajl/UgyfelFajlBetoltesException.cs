/*
 * Exception type whose message is a code string, thrown when UgyfelFajlManager cannot load a file.
 */
using System;

namespace Cimiratkitolto.Logic.UgyfelFajl
{
    public class UgyfelFajlBetoltesException : ApplicationException
    {
        public UgyfelFajlBetoltesException(String message) :
            base(message)
        { }
    }
}
