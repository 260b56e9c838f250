/*
 * Describes one input file in the Show request: its name, argument name, row and column counts,
 * and column names and types. Proxy.Show builds each instance with colnames and coltypes cut to
 * colnum entries, widening the types from short to int. Newtonsoft serializes the properties under
 * these lowercase names, so renaming one changes the JSON the GUI receives.
 */
namespace VAP.Bext.JsonRPC
{
    public class ShowRequestInputFileInfo
    {
        public string filename           // ファイル名
        {
            set;
            get;
        }
        public string fileargname       // ファイル引数名
        {
            set;
            get;
        }
        public int rownum               // データ行数
        {
            set;
            get;
        }
        public int colnum               // データ列数
        {
            set;
            get;
        }
        public string[] colnames        // 列名配列
        {
            set;
            get;
        }
        public int[] coltypes           // 列タイプ配列
        {
            set;
            get;
        }

        public ShowRequestInputFileInfo(
            string inputFilename,
            string inputFileArgname,
            int inputRownum,
            int inputColnum,
            string[] inputColnames,
            int[] inputColtypes
            )
        {
            filename = inputFilename;
            fileargname = inputFileArgname;
            rownum = inputRownum;
            colnum = inputColnum;
            coltypes = inputColtypes;
            colnames = inputColnames;
        }
    }
}
