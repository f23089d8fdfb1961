// Stand-in for the ECU communication server program (Bin/ECUCommServer.exe, the registry's
// ECUCommServer FileName). A plain stand-in that just runs, showing its WinName as window title:
// the server's work and the ECU itself live in EcbClientDLL's shared image file (ecbclient.c).
using System.Windows.Forms;
using Microsoft.Win32;

static class ECUCommServer {
    static void Main() {
        var title = Registry.GetValue(@"HKEY_LOCAL_MACHINE\Software\ELVENO Technology Srl\ECUCommServer", "WinName", "ECServer TCP/IP");
        Application.Run(new Form { Text = (string)title, WindowState = FormWindowState.Minimized });
    }
}
