using System.Windows.Forms;
namespace PelvaDex
{
    public class MainDlg : Form
    {
        public void UpdateOutput(string sMessage) { }
    }
}
