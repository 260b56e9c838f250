/*
 * Parameters for one input file, held as text fields that CSVParamBase serialises in field order:
 * paths, modification stamp, type, delimiter, title-row flags and content length.
 */
namespace VMSToolLib.Param
{
    /// <summary>
    /// InputFileInfo
    /// 入力ファイル情報(InputFileInfo.csv の1行)
    /// </summary>
    public class InputFileInfo : CSVParamBase
    {
        public string AbsFileName = "";
        public string RelFileName = "";
        public string LastModify = "";
        public string FileType = "";
        public string Delimiter = "";
        public string TitleRowExist = "";
        public string TitleRowUse = "";
        public string ContentsLength = "";
    }
}
