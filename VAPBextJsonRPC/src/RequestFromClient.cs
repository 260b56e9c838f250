/*
 * Holds the JSON shape of a request from the GUI, which RequestHandler deserializes: a method name
 * with arguments, plus an ifo file path and the lines that Run writes into it.
 */
using System.Collections.Generic;

namespace VAP.Bext.JsonRPC
{
    public class RequestFromClient
    {
        public string method_name
        {
            set;
            get;
        }
        public IList<object> method_args
        {
            set;
            get;
        }
        public string ifo_filename
        {
            set;
            get;
        }
        public IList<string> ifo_contents
        {
            set;
            get;
        }
    }
}
