/*
 * Obtains the run-node object from m_vmsObj and keeps it in dllRunNode, cast to vmsNodeRun.
 */
using VMSDLLNode;

namespace CallMakeTreeDll
{
    partial class NewTree
    {
        /// <summary>
        /// Dllで使うオブジェクトをVMSから受け取る
        /// </summary>
        void makeDllRunNode()
        {
            dllRunNode = (vmsNodeRun)m_vmsObj.getDllRunNode();
        }
    }
}
