/*
 * Declares a static P/Invoke wrapper over the native imagepro.dll, which manages numbered folders
 * of images, their annotations, menus, printing, saving and window state. Most members are raw
 * extern entry points that callers use directly; a few small static helpers fix argument values or
 * call order on top of them. Folder and image IDs are plain ints that the native side owns, and
 * the info getters and setters pick a field by a numeric index. Per-folder managed data lives in a
 * process-wide store whose int handle the native library keeps as the folder's user data.
 */
namespace WelroNex.MireVia.Ui
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Has no instance state; every member is static, so the class acts as a namespace for the
    /// native calls plus helpers.
    /// </summary>
    public class IP
    {
        /// <summary>
        /// Every import here uses default DllImport marshalling: a bool result or argument crosses
        /// as a 4-byte Win32 BOOL, and a string argument is passed as an ANSI char pointer for the
        /// duration of the call.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern bool ipCloseAllFolders();
        [DllImport(strImageProDll)]
        public static extern bool ipCloseFolder(int nID);
        [DllImport(strImageProDll)]
        public static extern bool ipConvertImage(int nFolderID, int nImageID, int nFormat, int cx, int cy, string pPathName);
        [DllImport(strImageProDll)]
        public static extern bool ipCopyAnnotation(int nFolderID, int nImageID, int nAnnoID);
        [DllImport(strImageProDll)]
        public static extern void ipCreateHelpWindow(string pHelpString);
        [DllImport(strImageProDll)]
        public static extern void ipDisplayBalloon(string pText, int nFolderID, int nImageID, int x, int y, int Density, int dwFlags);
        [DllImport(strImageProDll)]
        public static extern int ipDrag();
        [DllImport(strImageProDll)]
        public static extern bool ipEnableMessageHandler(int nFolderID, int nImageID, int nMsgFilter, int pdwMsgFilter, IntPtr hInstance, int nResCursor);
        [DllImport(strImageProDll)]
        public static extern void ipExecuteMenu(int nID);
        [DllImport(strImageProDll)]
        public static extern void ipDestroy();
        [DllImport(strImageProDll)]
        public static extern void ipDrawShade(IntPtr hDC, int top, int bottom, int ParentHeight, int Dstleft, int Dsttop, int Dstright, int Dstbottom);
        /// <summary>
        /// The IntPtr is passed through unchanged as a raw address, so the buffer it points to must
        /// be allocated by the caller and stay valid while the call runs.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern int ipGetAnnotationInfo(int nFolderID, int nImageID, int nAnnoID, IntPtr pInfo);
        /// <summary>
        /// With a string return type, the marshaller copies the returned ANSI text into a managed
        /// string and then releases the native pointer with CoTaskMemFree.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern string ipGetAnnotationText(int nFolderID, int nImageID, int nAnnoID);
        [DllImport(strImageProDll)]
        public static extern string ipGetAppRegistryKey();
        [DllImport(strImageProDll)]
        public static extern bool ipGetCheckMenuUI();
        [DllImport(strImageProDll)]
        public static extern string ipGetConfiguration();
        [DllImport(strImageProDll)]
        public static extern string ipGetContextHelpString();
        [DllImport(strImageProDll)]
        public static extern bool ipGetDicomPixels(int nFolderID, int nImageID, IntPtr pMetaInfo);
        [DllImport(strImageProDll)]
        public static extern bool ipGetEnableMenuUI();
        /// <summary>
        /// Kept private so callers go through GetFolderData and FolderIsClosing, which turn the
        /// stored int back into a _dataBag entry.
        /// </summary>
        [DllImport(strImageProDll, EntryPoint="ipGetFolderData")]
        private static extern int ipGetFolderData(int nID);
        [DllImport(strImageProDll)]
        public static extern IntPtr ipGetFont();
        [DllImport(strImageProDll)]
        public static extern string ipGetImageName(int nFolderID, int nImageID);
        /// <summary>
        /// The info getters share one pattern: nIndex chooses which field to read for the folder or
        /// image, and the helpers below use the fixed indices 0, 2, 4 and 8.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern int ipGetFolderInfo(int nIndex, int nID);
        [DllImport(strImageProDll)]
        public static extern string ipGetFolderInfoString(int nIndex, int nID);
        [DllImport(strImageProDll)]
        public static extern string ipGetFolderName(int nID);
        [DllImport(strImageProDll)]
        public static extern bool ipGetFolderSelection();
        [DllImport(strImageProDll)]
        public static extern int ipGetForeground();
        [DllImport(strImageProDll)]
        public static extern string ipGetFTPPassword();
        [DllImport(strImageProDll)]
        public static extern string ipGetFTPServer();
        [DllImport(strImageProDll)]
        public static extern string ipGetFTPUser();
        [DllImport(strImageProDll)]
        public static extern string ipGetHeaderValue(int nFolderID, int nImageID, string pKey);
        [DllImport(strImageProDll)]
        public static extern IntPtr ipGetHImageProWnd();
        [DllImport(strImageProDll)]
        public static extern int ipGetImageInfo(int nIndex, int nFolderID, int nImageID);
        [DllImport(strImageProDll)]
        public static extern string ipGetImageInfoString(int nIndex, int nFolderID, int nImageID);
        [DllImport(strImageProDll)]
        public static extern int ipGetInfo(int nIndex);
        [DllImport(strImageProDll)]
        public static extern string ipGetInfoString(int nIndex);
        [DllImport(strImageProDll)]
        public static extern int ipGetKeyboardKey(int nMenuID);
        [DllImport(strImageProDll)]
        public static extern int ipGetLanguage();
        [DllImport(strImageProDll)]
        public static extern string ipGetLicenseCompany();
        [DllImport(strImageProDll)]
        public static extern string ipGetLicenseUser();
        [DllImport(strImageProDll)]
        public static extern string ipGetLocalizerImagePathName();
        [DllImport(strImageProDll)]
        public static extern int ipGetMenuID(int nID, string pString);
        [DllImport(strImageProDll)]
        public static extern int ipGetMenuStatus(int nID);
        [DllImport(strImageProDll)]
        public static extern bool ipGetModalDialog();
        [DllImport(strImageProDll)]
        public static extern bool ipGetOpenErrorMessage();
        [DllImport(strImageProDll)]
        public static extern string ipGetPrintImageTitle();
        [DllImport(strImageProDll)]
        public static extern string ipGetPrintJobID();
        [DllImport(strImageProDll)]
        public static extern string ipGetPrintPageTitle();
        [DllImport(strImageProDll)]
        public static extern string ipGetSaveFileExt();
        [DllImport(strImageProDll)]
        public static extern bool ipGetSaveModifiedFolder();
        [DllImport(strImageProDll)]
        public static extern string ipGetSavePathName();
        [DllImport(strImageProDll)]
        public static extern bool ipGetSavePrompt();
        [DllImport(strImageProDll)]
        public static extern bool ipGetStatusLine();
        [DllImport(strImageProDll)]
        public static extern string ipGetStatusText();
        [DllImport(strImageProDll)]
        public static extern string ipGetStructFolderName(int nID);
        [DllImport(strImageProDll)]
        public static extern bool ipGetUserClose();
        [DllImport(strImageProDll)]
        public static extern int ipGetVersionBuild();
        [DllImport(strImageProDll)]
        public static extern int ipGetVersionMajor();
        [DllImport(strImageProDll)]
        public static extern int ipGetVersionMinor();
        [DllImport(strImageProDll)]
        public static extern bool ipMakeChildWindow(IntPtr hWnd, int Position);
        [DllImport(strImageProDll)]
        public static extern string ipModifyMenuItem(int nIdCurrent, int nIdNew, string pTextNew);
        [DllImport(strImageProDll)]
        public static extern bool ipMoveFolder(int nIdFrom, int nIdTo);
        [DllImport(strImageProDll)]
        public static extern bool ipOpenImageFile(int nID, string pPathName);
        [DllImport(strImageProDll)]
        public static extern int ipOpenFileFolder(int nID, string pPathName);
        [DllImport(strImageProDll)]
        public static extern int ipOpenFileFolderExtList(int nID, string pPathName, string pExtList);
        [DllImport(strImageProDll)]
        public static extern bool ipOpenFolder(int nID, string pFolderName, int nCount);
        /// <summary>
        /// Each buffer goes with its own size argument; only the pointers cross the boundary, so
        /// the memory behind them must stay in place for the whole call.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern int ipOpenImage(string pImageName, IntPtr pImageBuffer, int SizeImage, IntPtr pModifyBuffer, int SizeModify);
        [DllImport(strImageProDll)]
        public static extern int ipOpenWorkFolder(int nID, string pFolderName);
        [DllImport(strImageProDll)]
        public static extern bool ipPasteAnnotation(int nFolderID, int nImageID);
        [DllImport(strImageProDll)]
        public static extern bool ipReplaceImageFile(int nFolderID, int nImageID, string pPathName);
        [DllImport(strImageProDll)]
        public static extern bool ipSaveAllFolders();
        [DllImport(strImageProDll)]
        public static extern bool ipSaveFolder(int nID);
        [DllImport(strImageProDll)]
        public static extern bool ipSetAnnotationText(int nFolderID, int nImageID, int nAnnoID, int PosX, int PosY, string pText);
        [DllImport(strImageProDll)]
        public static extern void ipSetAppRegistryKey(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetCheckMenuUI(bool bMode);
        [DllImport(strImageProDll)]
        public static extern bool ipSetConfiguration(string pBuffer);
        [DllImport(strImageProDll)]
        public static extern void ipSetContextHelpString(string pString);
        [DllImport(strImageProDll)]
        public static extern bool ipSetDicomTag(int nFolderID, int Group, int Element, string pFormat);
        [DllImport(strImageProDll)]
        public static extern void ipSetEnableMenuUI(bool bMode);
        /// <summary>
        /// Private for the same reason as ipGetFolderData: SetFolderData is the only path that
        /// stores a handle issued by _dataBag here.
        /// </summary>
        [DllImport(strImageProDll, EntryPoint="ipSetFolderData")]
        private static extern bool ipSetFolderData(int nID, int dwUserData);
        [DllImport(strImageProDll)]
        public static extern bool ipSetFolderInfo(int nIndex, int nID, int nValue);
        [DllImport(strImageProDll)]
        public static extern bool ipSetFolderInfoString(int nIndex, int nID, string pValue);
        [DllImport(strImageProDll)]
        public static extern void ipSetFolderName(int nFolderID, string pFolderName);
        [DllImport(strImageProDll)]
        public static extern void ipSetFolderSelection(bool bMode);
        [DllImport(strImageProDll)]
        public static extern void ipSetForeground(int Mode);
        [DllImport(strImageProDll)]
        public static extern void ipSetFTPPassword(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetFTPServer(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetFTPUser(string pString);
        [DllImport(strImageProDll)]
        public static extern bool ipSetImageInfo(int nIndex, int nFolderID, int nImageID, int nValue);
        [DllImport(strImageProDll)]
        public static extern bool ipSetImageInfoString(int nIndex, int nFolderID, int nImageID, string pValue);
        [DllImport(strImageProDll)]
        public static extern bool ipSetInfo(int nIndex, int nValue);
        /// <summary>
        /// Unlike most setters in this class, this one returns an int rather than a bool, and
        /// SetLayoutString passes that int back unchanged.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern int ipSetInfoString(int nIndex, string pValue);
        [DllImport(strImageProDll)]
        public static extern bool ipSetKeyboardKey(int nMenuID, int nKeyAndFlags);
        [DllImport(strImageProDll)]
        public static extern void ipSetLocalizerPathName(string pString);
        /// <summary>
        /// Two overloads bind to the same native entry point; C# picks one by the type of the
        /// second argument, so a string goes as an ANSI pointer and an int as a plain integer.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern void ipSetLogo(int hInst, string nID, int Col1, int Col2, int Col3, int Col4);
        [DllImport(strImageProDll)]
        public static extern void ipSetLogo(int hInst, int nID, int Col1, int Col2, int Col3, int Col4);
        [DllImport(strImageProDll)]
        public static extern void ipSetMenuStatus(int nID, int nState);
        [DllImport(strImageProDll)]
        public static extern void ipSetModalDialog(bool bMode);
        [DllImport(strImageProDll)]
        public static extern void ipSetOpenErrorMessage(bool bMode);
        [DllImport(strImageProDll)]
        public static extern void ipSetPrintImageTitle(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetPrintJobID(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetPrintPageTitle(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetSaveFileExt(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetSaveModifiedFolder(bool bMode);
        [DllImport(strImageProDll)]
        public static extern void ipSetSavePathName(string pString);
        [DllImport(strImageProDll)]
        public static extern void ipSetSavePrompt(bool bMode);
        [DllImport(strImageProDll)]
        public static extern void ipSetStatusLine(bool bMode);
        [DllImport(strImageProDll)]
        public static extern void ipSetStatusText(string pText);
        [DllImport(strImageProDll)]
        public static extern void ipSetStructFolderName(int nFolderID, string pFolderName);
        [DllImport(strImageProDll)]
        public static extern void ipSetUserClose(bool bMode);
        /// <summary>
        /// Receives the window handle that is given to the native library as its event sink.
        /// </summary>
        [DllImport(strImageProDll)]
        public static extern bool ipStart(IntPtr hEventSinkWnd);
        [DllImport(strImageProDll)]
        public static extern void ipStop();
        [DllImport(strImageProDll)]
        public static extern void ipWaitForFolderOpened(int nID);
        [DllImport(strImageProDll)]
        public static extern void ipFreeMem(IntPtr pMem);
        [DllImport(strImageProDll)]
        public static extern bool ipAddMenuItem(int nID, string pMenuText, int hInstance, int dwResID, string pToolTipText, bool bDefault);
        [DllImport(strImageProDll)]
        public static extern bool ipCancelFolderOpen(int nFolderID);
        [DllImport(strImageProDll)]
        public static extern void ipCancelWaitForFolderOpened();
        [DllImport(strImageProDll)]
        public static extern bool ipCreate();
        [DllImport(strImageProDll)]
        public static extern void ipFunclog(string pMsg);

        public static void SetDicomTag(int nFolder, int iGroup, int iElement, string sFormat) { }

        /// <summary>
        /// IMA_FG_FOREGROUND has the implicit value 1, so the native call receives
        /// ipSetForeground(1).
        /// </summary>
        public static void SetToForeGround()
        {
            ipSetForeground((int)IMAFG.IMA_FG_FOREGROUND);
        }

        /// <summary>
        /// IMA_FG_HIDDEN has the implicit value 3, so this sends ipSetForeground(3).
        /// </summary>
        public static void SetToHidden()
        {
            ipSetForeground((int)IMAFG.IMA_FG_HIDDEN);
        }

        /// <summary>
        /// Opens a folder from a path, then gives it the caller's title; the native open result is
        /// returned as is.
        /// </summary>
        public static int OpenFileFolder(int nFolderID, string strPathName, string strTitle)
        {
            // Runs before the open so the localizer setting is already in place when
            // ipOpenFileFolder reads it.
            ipSetLocalizerPathName("-1");
            int nRetVal = ipOpenFileFolder(nFolderID, strPathName);
            // The title is applied whatever nRetVal holds, so it is set even when the open reports
            // a failure code.
            ipSetFolderName(nFolderID, strTitle);

            return nRetVal;
        }

        /// <summary>
        /// Writes the layout text to general info string index 0 and returns the int result from
        /// ipSetInfoString.
        /// </summary>
        public static int SetLayoutString(string strLayoutString)
        {
            return ipSetInfoString(0, strLayoutString);
        }

        /// <summary>
        /// Names the folder through folder info string index 0 rather than ipSetFolderName, which
        /// OpenFileFolder uses, and the bool result is discarded.
        /// </summary>
        public static void SetFolderName(int nFolder, string sFolderName)
        {
            ipSetFolderInfoString(0, nFolder, sFolderName);
        }

        /// <summary>
        /// The key is the DICOM Study Instance UID tag (0020,000D), written as two hex numbers
        /// joined by a comma; the header text comes back as is.
        /// </summary>
        public static string GetStudyInstanceUID(int nFolder, int nImageID)
        {
            return (ipGetHeaderValue(nFolder, nImageID, "0x0020,0x000D"));
        }

        /// <summary>
        /// Same lookup as GetStudyInstanceUID, using the DICOM Series Instance UID tag (0020,000E).
        /// </summary>
        public static string GetSeriesInstanceUID(int nFolder, int nImageID)
        {
            return (ipGetHeaderValue(nFolder, nImageID, "0x0020,0x000E"));
        }

        /// <summary>
        /// Returns general info index 4 as the active folder ID.
        /// </summary>
        public static int GetActiveFolder()
        {
            return (ipGetInfo(4));
        }

        /// <summary>
        /// Reads folder info index 0 for the given folder.
        /// </summary>
        public static int GetImageCount(int nFolder)
        {
            return (ipGetFolderInfo(0, nFolder));
        }

        /// <summary>
        /// Returns general info index 2 as the folder count.
        /// </summary>
        public static int GetFolderCount()
        {
            return (ipGetInfo(2));

        }

        /// <summary>
        /// Returns true only when folder info index 8 equals 0; a value of 1 or -1 gives false.
        /// </summary>
        public static bool IsFolderOpen(int nFolder)
        {
            return (ipGetFolderInfo(8, nFolder) == 0);
        }

        /// <summary>
        /// Forwards to ipDrag and returns its int result unchanged.
        /// </summary>
        public static int Drag()
        {
            return (ipDrag());
        }

        /// <summary>
        /// Attaches an int array to a folder: the array stays in managed memory and only its int
        /// handle from _dataBag is passed to the native side.
        /// </summary>
        public static void SetFolderData(int nFolder, int[] lstData)
        {
            // Store adds the array to the shared bag and returns the int handle that the native
            // folder keeps as its user data.
            int iDataBag = _dataBag.Store(lstData);
            ipSetFolderData(nFolder, iDataBag);
        }

        /// <summary>
        /// Reverses SetFolderData: it reads the handle back from the native folder and looks it up
        /// in _dataBag, so the folder must have had data set through SetFolderData first.
        /// </summary>
        public static int[] GetFolderData(int nFolder)
        {
            int iDataBag = ipGetFolderData(nFolder);
            return _dataBag.Retrieve(iDataBag);
        }

        /// <summary>
        /// Frees the folder's entry in _dataBag; it reads the handle from the native folder, so it
        /// has to run while the folder still reports that handle.
        /// </summary>
        public static void FolderIsClosing(int nFolder)
        {
            int iDataBag = ipGetFolderData(nFolder);
            _dataBag.Remove(iDataBag);
        }

        /// <summary>
        /// One store is shared by all folders in the process, and its handles are the only link
        /// between a native folder and its managed array.
        /// </summary>
        private static DataBag<int[]> _dataBag = new DataBag<int[]>();

        /// <summary>
        /// Every import in this class binds to this one library name, which Windows resolves
        /// through its normal DLL search when an entry point is first called.
        /// </summary>
        private const string strImageProDll = "imagepro.dll";

        /// <summary>
        /// Values are implicit and start at 0: background 0, foreground 1, minimized 2, hidden 3;
        /// the helpers cast them to int for ipSetForeground.
        /// </summary>
        public enum IMAFG
        {
            IMA_FG_BACKGROUND,
            IMA_FG_FOREGROUND,
            IMA_FG_MINIMIZED,
            IMA_FG_HIDDEN
        }
    }
}
