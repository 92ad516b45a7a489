/*
 * Declares the dual COM interface for the add-in's ten commands and hooks, each returning whether
 * it succeeded. Nine share one signature (project number, document number, XML file, copied-out
 * file, datasource name). That shared signature lets the example host find any of them by name
 * through reflection on this interface and pass one argument array.
 */
using System.Runtime.InteropServices;

namespace PWResourceList
{
    // The COM interface through which ProjectWise calls the add-in's commands and hooks.
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IPWResourceList
    {
        bool DisplayAndEditResourceList(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        /// <summary>
        /// The one member with another signature: the XML file comes first, and no copied-out file
        /// or datasource name is passed, so the host calls it directly.
        /// </summary>
        bool ReadAttributesFromXML(string sXMLFile, int iProjectNo, int iDocumentNo);
        bool ShowMyProjectInstructions(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        bool ShowProjectInstructions(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        bool CopyOutFilesFromXML(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        bool CopyOutGPKFile(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        bool CopyOutFilesFromSET(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        bool CopyOutFilesForC3DSET(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        bool PurgeFilesFromXML(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
        bool WriteDocumentDetailsToXML(int iProjectNo, int iDocumentNo, string sXMLFile, string sCopiedOutFile, string sDatasourceName);
    }
}
