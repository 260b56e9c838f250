/*
 * Builds the payload that Proxy.Show serializes and sends to the GUI. It carries method_name fixed
 * to "Show", the callback IP and port of this process's RequestHandleServer, the active
 * application name as icon_name, the ifo file path and one entry per input file. The property
 * names become the JSON keys unchanged.
 */
namespace VAP.Bext.JsonRPC
{
    public class ShowRequest
    {
        public string method_name
        {
            set;
            get;
        }
        public string callback_ip
        {
            set;
            get;
        }
        public int callback_port
        {
            set;
            get;
        }
        public string icon_name
        {
            set;
            get;
        }
        public string ifo_filename
        {
            set;
            get;
        }
        public ShowRequestInputFileInfo[] input_files
        {
            set;
            get;
        }

        public ShowRequest(
            string callbackIP, 
            int callbackPort,
            string iconName,
            string ifoFilename,
            ShowRequestInputFileInfo[] inputFiles
            )
        {
            method_name = "Show";
            callback_ip = callbackIP;
            callback_port = callbackPort;
            icon_name = iconName;
            ifo_filename = ifoFilename;
            input_files = inputFiles;
        }
    }
}
