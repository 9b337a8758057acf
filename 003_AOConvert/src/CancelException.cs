/*
 * Defines an exception that carries only a message and adds no members.
 */
using System;

namespace AOConvert
{
    public class CancelException : Exception
    {
        public CancelException(string message) : base(message)
        {
        }
    }
}
