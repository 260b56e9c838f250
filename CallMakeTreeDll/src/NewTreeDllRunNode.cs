using prjBextActiveX;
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
            dllRunNode = (vmsNodeRun)((clsVmsObj)m_vmsObj).getDllRunNode();
        }
    }
}
