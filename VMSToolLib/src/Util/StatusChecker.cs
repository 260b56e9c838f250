/*
 * Declares status-reporting contracts: one sends a single status message, and the other extends it
 * with calls to start and stop status.
 */
namespace VMSToolLib.Util
{
    using VMSToolLib;
    using Infragistics.Win;
    using Infragistics.Win.UltraWinGrid;
    using Infragistics.Win.UltraWinTabControl;
    using System.Windows.Forms;

    public interface IStatusChecker
    {
        void SendStatus(string msg1line);
    }
    public interface IStatusChecker2 : IStatusChecker
    {
        void StartStatus();
        void StopStatus();
    }

}
