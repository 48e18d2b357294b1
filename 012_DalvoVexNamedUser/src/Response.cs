/*
 * Mutable result holder whose error code starts at -1 and message empty.
 */
using System;

namespace DalvoVex.NamedUser
{
    public class Response
    {
        public bool success;
        public object data;
        public int errorCode = -1;
        public String errorMessage = String.Empty;
    }
}
