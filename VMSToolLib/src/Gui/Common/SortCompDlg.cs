/*
 * A dialog form whose InitializeComponent sets up only the window itself: a fixed client size, no
 * control, minimize or maximize boxes, an icon from the form's resources, the title text and a
 * Load handler. Every event handler is empty except button1_Click, which closes the form.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using VMSToolLib.Util;
using VMSToolLib.Param;

namespace VMSToolLib.Gui.Common
{
    public class SortCompDlg : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;

        public SortCompDlg()
        {
            InitializeComponent();
        }

        /// <summary>
        /// 使用されているすべてのリソースをクリーンアップします。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The designer container's components are released only when disposing is true, as on
            // an explicit Dispose call. The base call runs in both cases.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows フォーム デザイナで生成されたコード
        /// <summary>
        /// デザイナ サポートに必要なメソッドです。
        /// このメソッドの内容をコード エディタで変更しないでください。
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(SortCompDlg));
            this.AllowDrop = true;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
            this.ClientSize = new System.Drawing.Size(624, 368);
            this.ControlBox = false;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SortCompDlg";
            this.Text = "配置と補間の設定";
            this.Load += new System.EventHandler(this.SortCompDlg_Load);
        }
        #endregion

        private void button1_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void button1_Click_1(object sender, System.EventArgs e)
        {

        }

        private void SumupListBox_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {

        }

        private void SortTabControl_SelectedTabChanged(object sender, Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs e)
        {

        }

        private void SortCompDlg_Load(object sender, System.EventArgs e)
        {

        }

        private void OtherTextBox_ValueChanged(object sender, System.EventArgs e)
        {

        }
    }
}
