// Example host: plays ProjectWise's part. It creates PWResourceList and calls the methods named on
// its command line, in order, as one ProjectWise session would:
//   PWHost <server:name> <Method> <projectNo> <documentNo> [<Method> <projectNo> <documentNo> ...]
// The stand-in's datasource is the folder named by the environment variable PW_DATASOURCE.
// While a form that a call left open is open, it keeps a message loop.
using System;
using System.Text;
using System.Threading;
using System.Windows.Forms;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        var addin = new PWResourceList.PWResourceList();
        bool all = true;
        for (int i = 1; i + 2 < args.Length; i += 3)
        {
            int project = int.Parse(args[i + 1]), document = int.Parse(args[i + 2]);
            bool result;
            if (args[i] == "ReadAttributesFromXML")
            {
                // ProjectWise hands this hook the document's copied-out file.
                var file = new StringBuilder(1024);
                PWWrapper.aaApi_CopyOutDocument(project, document, null, file, file.Capacity);
                result = addin.ReadAttributesFromXML(file.ToString(), project, document);
            }
            else
                result = (bool)typeof(PWResourceList.IPWResourceList).GetMethod(args[i]).Invoke(addin, new object[] { project, document, null, null, args[0] });
            Console.WriteLine(args[i] + ": " + result);
            all &= result;
        }
        while (Application.OpenForms.Count > 0)
        {
            Application.DoEvents();
            Thread.Sleep(20);
        }
        return all ? 0 : 1;
    }
}
