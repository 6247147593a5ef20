/*
 * Shows one progress bar for all file transfers under way, both sends and receives. A background
 * thread sums TotalLength and CurrentLength over the transfer threads in the main form's two
 * tables once a second and stores the sums under a lock on the form. The one-second timer copies
 * them under the same lock and scales them to the bar. The form hides while no transfer is listed
 * or the total is zero.
 */
using FileSend.MyControls;
using FileSend.Threads;
using System;
using System.Collections;
using System.Threading;
using System.Windows.Forms;

namespace FileSend.Forms
{
    public partial class FileSendProgressForm : MyForm
    {
        public MainForm faForm;
        private Hashtable htSendList;
        private Hashtable htRevList;
        private float TotalLength = 0;
        private float CurrentLength = 0;
        
        public FileSendProgressForm(MainForm fatherForm)
        {
            //
            // The InitializeComponent() call is required for Windows Forms designer support.
            //
            InitializeComponent();
            
            faForm = fatherForm;
            htSendList = faForm.htSendFileList;
            htRevList = faForm.htRevFileList;
            
            // Marked background so this thread, whose loop never exits, does not keep the process
            // alive after the main form closes.
            Thread CountProgress = new Thread(new ThreadStart(CountProgressThread));
            CountProgress.IsBackground = true;
            CountProgress.Name = "统计总进度线程";
            CountProgress.Start();
        }
        
        void tmrFileSendProgress_Tick(object sender, System.EventArgs e)
        {
            if (htSendList.Count + htRevList.Count == 0)
            {
                this.Hide();
            }
            else
            {
                float TL, CL;
                lock (this)
                {
                    TL = TotalLength;
                    CL = CurrentLength;
                }
                // A zero total would give a non-finite quotient that Convert.ToInt32 rejects, so
                // the form stays hidden instead. Example: CL 250, TL 1000, Maximum 1000 gives
                // Value 250.
                if (TL > 0)
                {
                    this.Show();
                    this.pbFileSendTotal.Value = Convert.ToInt32(CL * this.pbFileSendTotal.Maximum / TL);
                }
                else
                    this.Hide();
            }
        }
        
        private void CountProgressThread()
        {
            while (true)
            {
                // Sums restart at zero each pass, so transfers removed from the tables drop out of
                // the total.
                float TL = 0;
                float CL = 0;
                
                // Each table is locked only while it is enumerated, so the two sums may come from
                // slightly different moments.
                lock (htSendList)
                {
                    foreach (SendFileThread sft in htSendList.Values)
                    {
                        TL += sft.TotalLength;
                        CL += sft.CurrentLength;
                    }
                }
                
                lock (htRevList)
                {
                    foreach (RevFileThread rft in htRevList.Values)
                    {
                        TL += rft.TotalLength;
                        CL += rft.CurrentLength;
                    }
                }
                
                // Both are set under one lock so the timer reads them from the same cycle.
                lock (this)
                {
                    TotalLength = TL;
                    CurrentLength = CL;
                }
                
                Thread.Sleep(1000);
            }
        }
        
        void FileSendProgressForm_Load(object sender, System.EventArgs e)
        {
            ResetPosition();
        }
        
        public void ResetPosition()
        {
            this.Left = (Screen.PrimaryScreen.Bounds.Width - this.Width) / 2;
            this.Top = -topicHeight + 2 * sideHeight;
        }
    }
}
