/*
 * Hosts an external image viewer, reached through the IP calls, as a child of this borderless
 * form, and lists one patient's studies and series in a tree grid beside it. The Add* backend
 * methods fill the in-memory DcmDir, and DisplayDicomDir renders it into the grid. Each row keeps
 * its data as cell user data: the DcmStudy in column 0 or the DcmSeries in column 1, the internal
 * ID in column 2, and a random verify ID in the PreViewImage column. Opening a folder parks its ID
 * list in arrNextFolderData for the folder-open event, and HighlightFoldersInGrid reads those IDs
 * back to color rows. Viewer events arrive through WndProc and CipEventHandler, and hotkeys on the
 * viewer window drive the embedded recorder according to its status.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using WelroNex.MireVia.Ui;
using WelroNex.MireVia.Ui.Tools;
using System.Xml;
using System.Xml.Serialization;
using C1.Win.C1FlexGrid;

namespace ImageProWebViewer
{
    public partial class UIMain : Form
    {
        #region Felder

        /// <summary>
        /// Turns the window messages that WndProc passes in into the folder, layout and terminate
        /// events. OnInitDialog starts it with this form and subscribes to them.
        /// </summary>
        private CipEventHandler objIpEventHandler = new CipEventHandler();

        /// <summary>
        /// The background thumbnail worker, created in OnInitDialog. ClearGrid, DisplayGrid and
        /// StopImagePro use it, so they depend on OnInitDialog having got past ipCreate.
        /// </summary>
        private ImageLoader objImageLoader;

        /// <summary>
        /// The patient/study/series/image tree filled by the backend methods. Display and the
        /// accession-number grouping only ever use Patients[0].
        /// </summary>
        private DcmDir _dir = new DcmDir();

        /// <summary>
        /// Created in OnInitDialog. Its FindReportsDone event decides whether btnBefund is shown,
        /// and AddReport forwards to it.
        /// </summary>
        private lgReport _objLgReport = null;

        /// <summary>
        /// Holds the hotkey registrations. It is created in RegisterHotkeys and unloaded in
        /// StopImagePro.
        /// </summary>
        private lgFunctionManager objLgFunctionManager;

        /// <summary>
        /// Seeded from the clock ticks modulo int.MaxValue so the seed fits in an int. Its values
        /// tag thumbnail orders, so a thumbnail from an earlier grid fill is dropped unless its ID
        /// happens to match the current one.
        /// </summary>
        private Random RandomGenerator = new Random((int)(DateTime.Now.Ticks % int.MaxValue));

        /// <summary>
        /// The ID list for the next folder that reports being opened. OpenFileFolder sets it, and
        /// objIpEventHandler_OnipFolderOpen hands it to IP.SetFolderData and resets it to null.
        /// Each list therefore reaches one folder only.
        /// </summary>
        private int[] arrNextFolderData;

        #endregion

        #region Frontend-Methoden
        

        /// <summary>
        /// Only wires handlers. The viewer itself is set up in the Load handler, after the form has
        /// a window handle to pass to ipStart.
        /// </summary>
        public UIMain()
        {
            Programm.Log("UIMain: constructor start");

            InitializeComponent();

            // Load starts the viewer through OnInitDialog and then registers the hotkeys.
            Load += new EventHandler(UIMain_Load);

            recControl1.EventLog += new RecControl.EventLogEventHandler(recControl1_EventLog);

            // When dictation is done, the whole viewer is shut down through StopImagePro.
            recControl1.EventDictateDone += new RecControl.EventDictateDoneEventHandler(recControl1_EventDictateDone);

            Programm.Log("UIMain: constructor finished");
        }

        /// <summary>
        /// schließt das Formular und das ganze Programm beim Beenden des Sprachdiktats
        /// </summary>
        private void recControl1_EventDictateDone()        
        {
            StopImagePro();
        }


        /// <summary>
        /// passt den Log-Text an (inkl. Zeitstempel)
        /// </summary>
        private void recControl1_EventLog()
        {
            Programm.LogRecorder(recControl1.LogText);
        }

        /// <summary>
        /// Guard so that the shutdown sequence runs only once, even though btnEnd, dictation done
        /// and the terminate event all call StopImagePro.
        /// </summary>
        private bool bStopping = false;
        /// <summary>
        /// beendet ImajePro
        /// </summary>
        private void StopImagePro()
        {
            if (bStopping) return;

            // The event is raised before the flag is set and before any teardown, so it is raised
            // once per shutdown.
            Programm.RaiseImageProEvent(1);
            bStopping = true;

            Programm.Log(" StopImagePro...");
            // Teardown order: hotkeys first, then the thumbnail worker, then the viewer is stopped
            // and destroyed. Both objLgFunctionManager and objImageLoader are used without a null
            // check, so this relies on Load having created them.
            objLgFunctionManager.Unload();
            objImageLoader.StopWorker();
            IP.ipStop();
            IP.ipDestroy();
        }


        /// <summary>
        /// Wenn das Hauptfenster angezeigt wird - ImagePro initialisieren!
        /// </summary>
        private void UIMain_Load(object sender, EventArgs e)
        {
            Programm.Log("UIMain: load start");

            // Runs before RegisterHotkeys, because the hotkeys are bound to the window from
            // IP.ipGetHImageProWnd and StopImagePro needs both objects.
            OnInitDialog(); // ImagePro initialisieren

            RegisterHotkeys(); // Shortcuts für ImagePro aktivieren

            Programm.Log("UIMain: load finished");
        }

        /// <summary>
        /// ImagePro ordentlich starten
        /// </summary>
        private bool OnInitDialog()
        {
            // Every path ends by returning true, whether it succeeds, fails or throws. Failures
            // show up only as a message box and, for the two start failures, as DialogResult = OK.
            // An exception stops the remaining setup at the point where it was thrown.
            try
            {
                Programm.Log("OnInitDialog start");

                if (!IP.ipCreate())
                {
                    Programm.Log("   ipCreate failed");
                    MessageBox.Show("Initializing ImagePro failed");
                    // Setting DialogResult closes the form if it was shown with ShowDialog.
                    // objImageLoader stays null on this path.
                    DialogResult = DialogResult.OK;
                    return true;
                }
                
                      
                // neu erzeugen!
                objImageLoader = new ImageLoader();
                // Thumbnails come back as (row index, bitmap, verify ID) to
                // objImageLoader_ImageIsReady. The worker is started here, before DisplayGrid can
                // queue any orders.
                objImageLoader.ImageIsReady += new ImageLoader.ImageReadyDelegate(objImageLoader_ImageIsReady);
                objImageLoader.StartWorker();
                Programm.Log("   imageLoader started");

                // These options are set after ipCreate and before ipStart, and they are passed
                // exactly as written.
                IP.ipSetFolderSelection(true);           //enable folder selection
                IP.ipSetUserClose(false);                //deny closing of viewer by user
                IP.ipSetOpenErrorMessage(true);          //show error message if image cannot be loaded
                IP.ipSetSavePrompt(false);               //no save prompt if image is modified
                IP.ipSetSaveModifiedFolder(false);       //no save of modified folder
                IP.ipSetStatusLine(false);               //no status line at the bottom of the screen
                IP.ipSetForeground((int)IP.IMAFG.IMA_FG_FOREGROUND); //ImageWeb in foreground
                IP.ipSetAppRegistryKey(@"Software\BrariVio\IPWeb");
                Programm.Log("   ip-settings done");

                // A logo is set only when a logo path is configured.
                if (!string.IsNullOrEmpty(Programm.LogoPathName)) IP.ipSetLogo(0, Programm.LogoPathName, 0, 0, 0, 0);

                // ipStart must be called to initialize the ImagePro version
                Programm.Log("   try ip.start");
                // ipStart receives this form's handle. On failure it takes the same
                // message-box-and-close path as ipCreate, but with the thumbnail worker already
                // running.
                if (!IP.ipStart(this.Handle))
                {
                    Programm.Log("   ip.start failed");
                    MessageBox.Show("Starting ImagePro failed");
                    DialogResult = DialogResult.OK;
                    return true;
                }

                // return value is no handle, strange...
                Programm.Log("   bevore make-handle");
                // Makes the viewer a child of this form, passing the flag value as given. Any
                // return value is not used.
                IP.ipMakeChildWindow(this.Handle, 524288);
                Programm.Log("   make-handle ok");

                // Start links the handler to this form. From then on WndProc offers it every
                // message, and the subscriptions below route the viewer events to this form's
                // handlers.
                objIpEventHandler.Start(this);
                objIpEventHandler.OnipActivateFolder += new CipEventHandler.OnipFolderDelegate(objIpEventHandler_OnipActivateFolder);
                objIpEventHandler.OnipTerminate += new CipEventHandler.OnipEmptyDelegate(objIpEventHandler_OnipTerminate);
                objIpEventHandler.OnipFolderOpen += new CipEventHandler.OnipFolderDelegate(objIpEventHandler_OnipFolderOpen);
                objIpEventHandler.OnipLayoutChanged += new CipEventHandler.OnipLayoutChangedDelegate(objIpEventHandler_OnipLayoutChanged);
                objIpEventHandler.OnipActivateFolder += new CipEventHandler.OnipFolderDelegate(objIpEventHandler_OnipActivateFolder);
                objIpEventHandler.OnipFolderOpened += new CipEventHandler.OnipImageDelegate(objIpEventHandler_OnipFolderOpened);
                

                // Called once directly so the form takes the viewer's bounds right away. The
                // handler never reads its layout argument, so 0 has no effect.
                objIpEventHandler_OnipLayoutChanged(0);


                Programm.Log("   before InitGrid");
                // Subscribes the grid's size, drag, mouse and double-click handlers. Calling it
                // again would subscribe each handler a second time.
                InitGrid();
                Programm.Log("   initGrid done");

                HighlightFoldersInGrid();

                // Called by hand because the SizeChanged subscription in InitGrid only reacts to
                // later size changes. This sets the DatExa column width now.
                grdViewerStudySeries_SizeChanged(null, EventArgs.Empty);
                _objLgReport = new lgReport("");
                _objLgReport.FindReportsDone += new EventHandler(_objLgReport_FindReportsDone);
                // The lookup ends in _objLgReport_FindReportsDone, which shows or hides btnBefund.
                _objLgReport.FindReports();

                Programm.Log("   before Autoaply");
                // Opens the first series row, if the grid already has one, into folder 0.
                AutoPlay();
            }
            catch(Exception ex)
            {
                MessageBox.Show(ex.ToString());
            }
            finally
            {               
            }

            return true;
        }

        /// <summary>
        /// verarbeitet Tastenkombinationen, die für ImagePro relevant sind
        /// </summary>
        private void RegisterHotkeys()
        {
            // Each Register call takes a key, four flags passed as given, the viewer window and a
            // handler. F8 is registered twice with different flag sets, and both go to
            // ToggleRecord.
            objLgFunctionManager = new lgFunctionManager(this);            
            objLgFunctionManager.Register(Keys.Z, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_ToggleRecord);
            objLgFunctionManager.Register(Keys.Y, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_Play);
            objLgFunctionManager.Register(Keys.W, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_Forward);
            objLgFunctionManager.Register(Keys.V, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_Rewind);
            objLgFunctionManager.Register(Keys.U, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_StopWind);
            objLgFunctionManager.Register(Keys.X, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_Eol);
            objLgFunctionManager.Register(Keys.F1, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_F1);
            objLgFunctionManager.Register(Keys.F2, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_F2);
            objLgFunctionManager.Register(Keys.F3, false, true, true, false, IP.ipGetHImageProWnd(), HandleKeyPressed_F3);

            objLgFunctionManager.Register(Keys.F8, true, false, false, false, IP.ipGetHImageProWnd(), HandleKeyPressed_ToggleRecord);
            objLgFunctionManager.Register(Keys.F8, false, false, false, false, IP.ipGetHImageProWnd(), HandleKeyPressed_ToggleRecord);

            // F7 is handled on the form's own KeyDown instead. KeyPreview, set in the designer,
            // lets the form see keys before its child controls do.
            this.KeyDown += new KeyEventHandler(UIMain_KeyDown);
        }

        void UIMain_KeyDown(object sender, KeyEventArgs e)
        {
            // Only F7 is acted on. It calls ToggleRecord with a fresh HandledEventArgs, and every
            // other key passes through unchanged.
            switch (e.KeyCode)
            {
                case Keys.F7:
                    HandleKeyPressed_ToggleRecord(sender, new HandledEventArgs()); break;
            }
        }

        private void HandleKeyPressed_ToggleRecord(object sender, HandledEventArgs e)
        {
            Programm.Log("HandleKeyPressed_ToggleRecord start");

            // In Ready this starts recording, and in Recording it stops. Every other status
            // ignores the key, including Playing and Spooling.
            if (recControl1 == null) return;
            switch (recControl1.Status)
            {
                case RecControl.enumStatus.eNotReady:
                    break;
                case RecControl.enumStatus.ePlaying:
                    break;
                case RecControl.enumStatus.eReady:
                    Programm.Log("HandleKeyPressed_ToggleRecord Status ist Ready, also wird Record() aufgerufen");                    
                    recControl1.HandleButtonPress_Record();
                    break;

                case RecControl.enumStatus.eRecording:
                    Programm.Log("HandleKeyPressed_ToggleRecord Status ist Recording, also wird Stop() aufgerufen");                    
                    recControl1.HandleButtonPress_Stop();
                    break;

                case RecControl.enumStatus.eSpooling:
                    break;
                default:
                    break;
            }
        }
        private void HandleKeyPressed_Play(object sender, HandledEventArgs e)
        {
            Programm.Log("HandleKeyPressed_Play start");

            // Apart from the Playing and Ready branches, the key does nothing in NotReady,
            // Recording and Spooling.
            if (recControl1 == null) return;
            switch (recControl1.Status)
            {
                case RecControl.enumStatus.eNotReady:
                    break;
                case RecControl.enumStatus.ePlaying:
                    // While playing, the play key sends Stop, and only Ready starts playback.
                    recControl1.HandleButtonPress_Stop();
                    break;
                case RecControl.enumStatus.eReady:
                    recControl1.HandleButtonPress_Play();
                    break;

                case RecControl.enumStatus.eRecording:
                    break;

                case RecControl.enumStatus.eSpooling:
                    break;
                default:
                    break;
            }
        }

        private void HandleKeyPressed_Rewind(object sender, HandledEventArgs e)
        {
            // Rewinds with -2 in both Playing and Ready, and is ignored in every other status.
            if (recControl1 == null) return;
            switch (recControl1.Status)
            {
                case RecControl.enumStatus.eNotReady:
                    break;
                case RecControl.enumStatus.ePlaying:
                    recControl1.HandleButtonPress_Wind(-2); // bis zum ersten Knopf
                    break;
                case RecControl.enumStatus.eReady:
                    recControl1.HandleButtonPress_Wind(-2); // bis zum ersten Knopf
                    break;

                case RecControl.enumStatus.eRecording:
                    break;

                case RecControl.enumStatus.eSpooling:
                    break;
                default:
                    break;
            }
        }
        private void HandleKeyPressed_Forward(object sender, HandledEventArgs e)
        {
            // The forward counterpart of Rewind, winding with 2 in the same two statuses.
            if (recControl1 == null) return;
            switch (recControl1.Status)
            {
                case RecControl.enumStatus.eNotReady:
                    break;
                case RecControl.enumStatus.ePlaying:
                    // Winding forward and back with 2 / -2 is allowed only while playing or ready.
                    recControl1.HandleButtonPress_Wind(2);
                    break;
                case RecControl.enumStatus.eReady:
                    recControl1.HandleButtonPress_Wind(2);
                    break;
                    case RecControl.enumStatus.eRecording:
                    break;

                case RecControl.enumStatus.eSpooling:
                    break;
                default:
                    break;
            }
        }
        private void HandleKeyPressed_StopWind(object sender, HandledEventArgs e)
        {
            // Acts only in Spooling, where it sends WindStop. All other statuses ignore the key.
            if (recControl1 == null) return;
            switch (recControl1.Status)
            {
                case RecControl.enumStatus.eNotReady:
                    break;
                case RecControl.enumStatus.ePlaying:
                    break;
                case RecControl.enumStatus.eReady:
                    break;
                case RecControl.enumStatus.eRecording:
                    break;

                case RecControl.enumStatus.eSpooling:
                    recControl1.HandleButtonPress_WindStop();
                    break;
                default:
                    break;
            }
        }

        private void HandleKeyPressed_Eol(object sender, HandledEventArgs e)
        {
            // In Ready it sends Ready. In Recording it sends Stop and then Ready, in that order,
            // so the recording is stopped before it is finished.
            if (recControl1 == null) return;
            switch (recControl1.Status)
            {
                case RecControl.enumStatus.eNotReady:
                    break;
                case RecControl.enumStatus.ePlaying:
                    break;
                case RecControl.enumStatus.eReady:
                    recControl1.HandleButtonPress_Ready();
                    break;

                case RecControl.enumStatus.eRecording:
                    recControl1.HandleButtonPress_Stop();
                    recControl1.HandleButtonPress_Ready();
                    break;

                case RecControl.enumStatus.eSpooling:
                    break;
                default:
                    break;
            }
        }
        private void HandleKeyPressed_F1(object sender, HandledEventArgs e)
        {
            // Opens the reports only in Ready, and only while btnBefund is visible, which means
            // after FindReportsDone found reports. The HandledEventArgs is passed on as the
            // click's EventArgs.
            if (recControl1 == null) return;
            switch (recControl1.Status)
            {
                case RecControl.enumStatus.eNotReady:
                    break;
                case RecControl.enumStatus.ePlaying:
                    break;
                case RecControl.enumStatus.eReady:
                    if (btnBefund.Visible) btnBefund_Click(sender, e);
                    break;
                case RecControl.enumStatus.eRecording:
                    break;

                case RecControl.enumStatus.eSpooling:
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Bound to F2 in RegisterHotkeys. The body is empty, so the key has no effect.
        /// </summary>
        private void HandleKeyPressed_F2(object sender, HandledEventArgs e)
        {
        }

        /// <summary>
        /// Bound to F3 in RegisterHotkeys. The body is empty, so the key has no effect.
        /// </summary>
        private void HandleKeyPressed_F3(object sender, HandledEventArgs e)
        {
        }


        /// <summary>
        /// BACKEND-EVENT: Die Thumbnail eines ImagePro-Bildes wurde erzeugt
        /// </summary>
        /// <param name="iCode">Code des Bildes</param>
        /// <param name="objImage">Image</param>
        private void objImageLoader_ImageIsReady(int iCode, Bitmap objImage, int iVerifyID)
        {
            // The loader's code is the grid row index that DisplayGrid passed to AddNewOrder. The
            // bitmap is used only if that row's preview cell still holds the same verify ID. Any
            // exception, such as a row index beyond the grid or missing user data making the int
            // cast fail, is logged and the image is skipped.
            try
            {
                if (objImage == null) return;

                // Zu welcher Zeile gehört es?
                int iDataCol = grdViewerStudySeries.Cols["PreViewImage"].Index;
                int iRow = iCode;

                // Example: DisplayGrid stored 123456 on row 3 and queued (3, thumbnail, 123456).
                // If the grid has since been refilled and row 3 now holds 98765, the check fails
                // and the bitmap is ignored.
                int iTestID = (int)grdViewerStudySeries.GetUserData(iRow, iDataCol);

                if (iTestID == iVerifyID)
                {
                    // Bild und Text in derselben Zelle anzeigen
                    grdViewerStudySeries.Rows[iRow].ImageAndText = true;
                    grdViewerStudySeries.Rows[iRow].ImageAlign = ImageAlignEnum.LeftTop;

                    // Grid-Zellenhöhe anpassen
                    int iHeight = Math.Max(objImage.Height, grdViewerStudySeries.Rows[iRow].Height);

                    // Bild einfügen
                    grdViewerStudySeries.SetCellImage(iRow, iDataCol, objImage);
                    grdViewerStudySeries.Rows[iRow].Height = iHeight;
                }
            }
            catch (Exception ex)
            {                
                Programm.Log(ex.ToString());
            }
        }

        private void _objLgReport_FindReportsDone(object sender, EventArgs e)
        {
            // Runs when the report lookup finishes, so the button shows only when reports were
            // found.
            btnBefund.Visible = _objLgReport.FoundReports;
        }


        public void AddReport(string strReportURL)
        {
            // Needs _objLgReport, which OnInitDialog creates, so this must not be called before
            // Load.
            _objLgReport.AddReport(strReportURL);
        }


        /// <summary>
        /// öffnet den ersten Ordner im DicomDir und startet ggfs. gleich das Diktat.
        /// </summary>
        private void AutoPlay()
        {
            try
            {
                // Column 1 user data is set only on series rows, so study rows and the summary row
                // are skipped and the first series row wins.
                for (int i = 1; i < grdViewerStudySeries.Rows.Count - 1; i++) // Letzter Row ist Dummy zum Markieren, deswegen -1
                {
                    if (grdViewerStudySeries.GetUserData(i, 1) != null) // Nimm ersten Ordner, der ankommt...
                    {
                        // Selecting the row matters because OpenFolder reads the grid's current
                        // row.
                        grdViewerStudySeries.Row = i;
                        OpenFolder(0); // im Zweifel über alte Kopien drüberbügeln.
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                Programm.Log(ex.ToString());
            }
        }

        public void OpenAllFolders()
        {
            try
            {
                // Works in two passes. The first collects every ID held by open folders and the
                // indexes of closed ones. The second opens each series row whose ID is missing
                // into the next closed folder. Example: folder 0 is open with {10, 11, 12} and
                // folders 1 and 2 are closed; series rows with IDs 11, 13 and 14 send 13 to folder
                // 1 and 14 to folder 2.
                List<int> lstOpenedInternalSerInternalRow = new List<int>(); // Alle in open folders enthaltenen internen Serien-UIDs und zusätzlich die interne Row-ID der Series oder Study in GridView
                List<int> lstUnOpenedFolders = new List<int>(); // Alle nicht-gefüllten Ordner

                int iFolderCount = IP.GetFolderCount();

                // (1) Ermittle alle aktuell in einem offenen Verzeichnis enthaltenen Serien-IDs im ImageFolder und alle nicht offenen Ordner
                for (int iF = 0; iF < iFolderCount; iF++)
                {
                    if (IP.IsFolderOpen(iF))
                    {
                        // A folder opened from inside ImagePro has no folder data.
                        int[] iData = IP.GetFolderData(iF) ?? new int[0];
                        
                        // For a folder opened by a whole study, the IDs are the study ID followed
                        // by its series IDs, so its series count as already shown.
                        lstOpenedInternalSerInternalRow.AddRange(iData);

                        // z.B.: Folder enthält: StudyInternalUID, ser1, ser2, ser3
                        // lstOpen        : { StudyInternalUID, ser1, ser2, ser3 }
                    }
                    else
                    {
                        lstUnOpenedFolders.Add(iF);
                    }
                }

                // (2) Durchlaufe alle Zeilen des Layouts.
                // Hat die Studie oder die Serie innerhalb der Studie einen internal-UID, der NICHT in (1) ermittelt wurde?
                // Dann müssen wir den nötigen Ordner öffnen.
                // interne UIDs sind nur nummerische Ids.
                // Sonderfall: DICOM-Serien ohne UID - dann ist der Wert 0.
                int iExRow = 1;
                // Stops early once no closed folder is left. Row 0, the header, and the last row,
                // the summary, are never checked.
                for (; iExRow < grdViewerStudySeries.Rows.Count - 1 && lstUnOpenedFolders.Count > 0; iExRow++) // Row 0 ist Überschrift
                {
                    // Only series rows are considered here, because study rows are tree nodes.
                    if (!grdViewerStudySeries.Rows[iExRow].IsNode)
                    {                        
                        // Missing user data counts as 0, the same as a series without an internal
                        // ID, and such rows are never opened here.
                        int iDBSerieInternalUID = grdViewerStudySeries.GetUserData(iExRow, 2) == null  ? 0 : (int)grdViewerStudySeries.GetUserData(iExRow, 2);
                        if (iDBSerieInternalUID == 0) // current Row is a series and has no internal-id
                        {
                            // do nothing - possibility of using copies...
                        }
                        else if (!lstOpenedInternalSerInternalRow.Contains(iDBSerieInternalUID)) // open folder for current serie if serie is not contained in opened folders
                        {
                            // Selects the row for OpenFolder and then uses up the first free
                            // folder, so later rows take the following ones.
                            grdViewerStudySeries.Row = iExRow;
                            OpenFolder(lstUnOpenedFolders[0]);
                            lstUnOpenedFolders.RemoveAt(0);
                        }
                        else
                        {
                            // do nothing cause current opened folder contains the serie with the current grid row
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Programm.Log(ex.ToString());
            }
        }


        public void OpenAllImagesInOneFolder()
        {
            try
            {
                // Fills closed folders with one group per accession number of Patients[0], pairing
                // groups and closed folders in order until either runs out. Example: accession A
                // has study S1 (ID 5, series 6 and 7) and study S2 (ID 8, series 9). Its folder
                // gets the data {5, 6, 7, 8, 9} and both studies' file strings joined with '|'.
                List<int> lstUnOpenedFolders = new List<int>();

                int iFolderCount = IP.GetFolderCount();

                // (1) Ermittle alle nicht offenen Ordner
                for (int iF = 0; iF < iFolderCount; iF++)
                {
                    if (!IP.IsFolderOpen(iF))
                    {
                        lstUnOpenedFolders.Add(iF);
                    }
                }

                // Throws if no patient has been added. The exception is caught and logged below,
                // and nothing is opened.
                List<string> lstAccNbrs = _dir.Patients[0].GetAccessionNbrs();

                for (int iAcc = 0; iAcc < lstAccNbrs.Count && iAcc < lstUnOpenedFolders.Count; iAcc++)
                {
                    // Erzeuge Liste aller Dateineamen, die die Kriterien erfüllen
                    // Übergebe sie zum Ordner
                    List<string> lstfn = new List<string>();
                    List<int> lstData = new List<int>();
                    foreach (DcmStudy study in _dir.Patients[0].Studies)
                    {
                        if (study.AccNr == lstAccNbrs[iAcc])
                        {
                            lstfn.Add(study.GetFiles());
                            lstData.Add(study.InternalUID);
                            lstData.AddRange(study.GetIDsOfSeries());
                        }
                    }

                    // Combines the files of all studies with this accession number into the single
                    // strFiles string.
                    string strconcat = string.Join("|", lstfn.ToArray());

                    OpenFileFolder(lstUnOpenedFolders[iAcc], strconcat, lstData.ToArray(), "all Images with AccNr "+ lstAccNbrs[iAcc]);
                }

                HighlightFoldersInGrid();

            }
            catch (Exception ex)
            {
                Programm.Log(ex.ToString());
            }
        }

        private void objIpEventHandler_OnipFolderOpened(int nFolder, int nImage)
        {
            // Re-colors the grid once the viewer reports that a folder's loading is done.
            HighlightFoldersInGrid();
        }

        private void objIpEventHandler_OnipLayoutChanged(int nLayout)
        {
            // Wir müssen die backendseitige Größe auf die Größe der ImagePro-Plattform skalieren
            int iTop = IP.ipGetInfo(13);
            // Reads the four edges of the viewer area into top, left, bottom and right, and
            // derives the size from them. For example, left 0 and right 1280 give a width of 1280.
            int iLeft = IP.ipGetInfo(12);
            int iBot = IP.ipGetInfo(15);
            int iRight = IP.ipGetInfo(14);

            int iWidth = iRight - iLeft;
            int iHeight = iBot - iTop;

            // Unschöner Fix für ein Winforms-Problem:
            // Wenn die neu einzustellende Form dieselbe Größe hat wie die bisherige Form,
            // dann wird gar kein Resize-Event gefeuert (wird nicht behandelt, daher resize).
            // siehe StackOverflow-Link: http://stackoverflow.com/questions/2182658/how-to-maximize-a-form-to-second-monitor
            if (this.Bounds.Height == iHeight && this.Bounds.Width == iWidth)
            {
                // Example: the form is already 1280×1024 and the target is 1280×1024. It is first
                // set to 1281×1025 and then back to the target below, so the size really changes.
                this.SetBounds(iLeft, iTop, iWidth + 1, iHeight + 1);
            }

            // Setze Viewer-Abmessungen auf Größe der ImagePro-Plattform
            this.SetBounds(iLeft, iTop, iWidth, iHeight);

            // Rows are re-colored after every layout change, because the active folder may have
            // moved.
            HighlightFoldersInGrid();
        }


        /// <summary>
        /// übergibt ImagePro die vorgemerkten Daten für den geöffneten Ordner
        /// </summary>
        /// <param name="nFolder"></param>
        private void objIpEventHandler_OnipFolderOpen(int nFolder)
        {
            IP.ipSetLocalizerPathName("-1"); // Keine Lokalizer-Images anzeigen            

            // The parked list goes to whichever folder raises this event next. A folder opened
            // without OpenFileFolder finds null here, gets no data, and its rows stay unmarked.
            if (arrNextFolderData != null)
            {
                IP.SetFolderData(nFolder, arrNextFolderData);
                arrNextFolderData = null;
            }
        }

        private void objIpEventHandler_OnipTerminate()
        {
            Programm.Log("OnIPTerminate...");
            // Shares the shutdown path with btnEnd and dictation done. Its guard makes repeated
            // terminate events harmless.
            StopImagePro();
        }

        /// <summary>
        /// wenn ein Ordner in ImagePro aktiviert wird, diesen im Grid markieren
        /// </summary>
        /// <param name="nFolder"></param>
        private void objIpEventHandler_OnipActivateFolder(int nFolder)
        {
            // Rows are re-colored so that the newly active folder's rows get the Active style.
            HighlightFoldersInGrid();
        }


        /// <summary>
        /// Hier kommen ImagePro-Events an.
        /// </summary>
        /// <param name="m"></param>
        protected override void WndProc(ref Message m)
        {
            // The base handling runs first. Then every message is offered to objIpEventHandler,
            // which raises the matching subscribed event.
            base.WndProc(ref m);

            objIpEventHandler.ProcessMessage(ref m);
        }
        #endregion


        #region Backend-Methoden

        /// <summary>
        /// BACKEND-METHODE: übergibt das Layout-Xml von Außen
        /// </summary>
        /// <param name="strLayoutstring"></param>
        public void SetLayout(string strLayoutstring)
        {
            // The string goes straight to IP.SetLayoutString without any check here.
            IP.SetLayoutString(strLayoutstring);
        }

        /// <summary>
        /// BACKEND-METHODE: leert das DicomDir
        /// </summary>
        public void ClearDicomDir()
        {
            // Only the data is cleared. The grid keeps its rows until DisplayDicomDir is called.
            _dir.Clear();
        }

        /// <summary>
        /// BACKEND-METHODE: fügt die Daten des Patienten dem DicomDir zu
        /// </summary>
        /// <param name="strName"></param>
        /// <param name="born"></param>
        public void AddPatient(string strName, DateTime born, string strPatid)
        {
            // No check for an existing PatientID is made, so each call appends a patient. Only
            // Patients[0] is ever displayed.
            DcmPatient pat = new DcmPatient();
            pat.Born = born;
            pat.Name = strName;
            pat.PatientID = strPatid;
            _dir.Patients.Add(pat);
        }

        /// <summary>
        /// BACKEND-METHODE: fügt die Daten der Studie dem DicomDir zu
        /// </summary>
        public void AddStudy(string strPatId, string strStudyUID, string modality, string studyDescription,
            DateTime studydate, string accNr, int iStudyID, string strStudyWadoURL) 
        {
            // The study is added only when a patient with strPatId exists and the study UID is
            // new. An unknown patient is silently ignored, and a known UID keeps its first values.
            DcmPatient pat = _dir.GetPatient(strPatId);
            if (pat != null)
            {
                DcmStudy study = pat.GetStudy(strStudyUID); // Check, if exists
                if (study == null)
                {
                    study = new DcmStudy();
                    study.StudyUID = strStudyUID;
                    study.Modality = modality;
                    study.StudyDescription = studyDescription;
                    study.StudyDate = studydate;
                    study.AccNr = accNr;
                    study.InternalUID = iStudyID;
                    study.StudyWadoURL = strStudyWadoURL;
                    pat.AddStudy(study);
                }
            }
        }

        /// <summary>
        /// BACKEND-METHODE: übergibt Daten einer Serie der Datenstruktur
        /// </summary>
        public void AddSerie(string strStudyUID, string strSerieUID, string seriesText, string seriesNumber,
            int iSerieID)
        {
            // The series is added only when its study UID is already in the dir and the series UID
            // is new. Otherwise the call changes nothing.
            DcmStudy study = _dir.GetStudy(strStudyUID);
            if (study != null)
            {
                DcmSeries series = study.GetSerie(strSerieUID);
                if (series == null)
                {
                    series = new DcmSeries();
                    series.SeriesUID = strSerieUID;
                    series.SeriesText = seriesText;
                    series.SeriesNumber = seriesNumber;
                    series.InternalUID = iSerieID;
                    study.AddSerie(series);
                }
            }
        }


        public void AddImage(string strSerieUID, string strImageUID, int instanceNumber,
            int iImageID)
        {
            Programm.Log("Add Image " + strImageUID+ " in Serie " + strSerieUID);

            // The image is added only when its series is known and the image UID is new. A
            // repeated UID leaves the first entry unchanged.
            DcmSeries series = _dir.GetSerie(strSerieUID);
            if (series != null)
            {
                DcmImage file = series.GetImage(strImageUID);
                if (file == null)
                {
                    file = new DcmImage();
                    file.InstanceUID = strImageUID;
                    file.InstanceNumber = instanceNumber;
                    file.InternalUID = iImageID;

                    series.AddImage(file);
                    Programm.Log("Add Image done");
                }
            }
        }

        #endregion




        /// <summary>
        /// Zeigt die DICOMDIR-Daten des ersten Patienten im Grid an.
        /// </summary>
        public void DisplayDicomDir()  
        {
            // With no patients the label and the grid are emptied. Otherwise only Patients[0] is
            // shown, with the label as "Name, dd.MM.yyyy", e.g. a birth date of 3 March 1950 gives
            // "…, 03.03.1950".
            if (_dir.Patients.Count < 1)
            {
                lblPat.Text = "";
                ClearGrid();
                HighlightFoldersInGrid();
            }
            else
            {
                lblPat.Text = _dir.Patients[0].Name + ", " + _dir.Patients[0].Born.ToString("dd.MM.yyyy");
                DisplayGrid(_dir.Patients[0]);
                HighlightFoldersInGrid();
            }
        }

        /// <summary>
        /// Richtet den Recorder ein.
        /// </summary>
        /// <param name="iPatid">PatientInternalID</param>
        /// <param name="iDiaid">DiagnosesInternalID</param>
        public void RecorderInit(int iPatid, int iDiaid)
        {
            // Buttons, user ID and web service URL are set before Init receives the patient and
            // diagnosis IDs.
            recControl1.ArrangeButtons();

            recControl1.UserID = Programm.RecorderUserId;
            recControl1.WebServiceURL = Programm.RecorderWebserviceUrl;

            // Init gives the recorder back the height that closing it took.
            recControl1.Init(iPatid, iDiaid);

            // Moves the panel's top down to the recorder's bottom while keeping its bottom edge.
            // With the designer sizes, bottom 354 and recorder bottom 208 give top 208 and height
            // 146.
            int iBottom = panel1.Bottom;

            // Grid etwas verkleinern, damit viel Platz für den Recorder ist.
            panel1.Location = new Point(panel1.Left, recControl1.Bottom);
            panel1.Height = iBottom - panel1.Top;
        }

        /// <summary>
        /// Recorder geduldig schließen
        /// </summary>
        public void RecorderClose()
        {
            // The recorder is closed with the Idle state, and then the grid takes back the
            // recorder's space.
            recControl1.Close(WelroNex.MireVia.Ui.CloseState.Idle);
            HideRecControl();
        }

        /// <summary>
        /// Grid auf den Platz des Recorders vergrößern.
        /// </summary>
        private void HideRecControl()
        {
            // The reverse of RecorderInit, keeping the panel's bottom edge. With the designer
            // sizes, the top moves from 208 back to the recorder's top of 89, and the height grows
            // from 146 to 265.
            int iBottom = panel1.Bottom;

            panel1.Location = new Point(panel1.Left, recControl1.Top);
            panel1.Height = iBottom - panel1.Top;
        }


        /// <summary>
        /// Passt die Griddimensionen und Eigenschaften an.
        /// </summary>
        private void InitGrid()
        {
            // Moves the grid's top to the recorder's Top and recomputes the height so that its
            // bottom edge stays where it was.
            int iBottom = grdViewerStudySeries.Bottom;

            // bestehendes Panel soll Höhe des Recorders annehmen
            grdViewerStudySeries.Top = recControl1.Top;
            grdViewerStudySeries.Height = iBottom - grdViewerStudySeries.Top;
            
            grdViewerStudySeries.ClipSeparators = "| ";
            // With the focus and highlight styles cleared, the selection does not recolor rows, so
            // row colors come only from HighlightFoldersInGrid.
            grdViewerStudySeries.Styles.Focus.Clear(StyleElementFlags.All);
            grdViewerStudySeries.Styles.Highlight.Clear();

            // Subscribed only here, so InitGrid must run exactly once for each handler to fire
            // once.
            grdViewerStudySeries.SizeChanged += new EventHandler(grdViewerStudySeries_SizeChanged);

            grdViewerStudySeries.StartDrag += new DragEventHandler(grdViewerStudySeries_StartDrag);
            grdViewerStudySeries.MouseDown += new MouseEventHandler(grdViewerStudySeries_MouseDown);
            grdViewerStudySeries.MouseMove += new MouseEventHandler(grdViewerStudySeries_MouseMove);
            grdViewerStudySeries.MouseUp += new MouseEventHandler(grdViewerStudySeries_MouseUp);
            grdViewerStudySeries.DoubleClick += new EventHandler(grdViewerStudySeries_DoubleClick);
        }

        /// <summary>
        /// ZUSTAND: doubleclick auf das Grid ist passiert
        /// AKTION: öffnet die gewählte Zeile im aktiven Ordner
        /// </summary>
        private void grdViewerStudySeries_DoubleClick(object sender, EventArgs e)
        {
            // Clears the press flag so that a mouse move right after the double-click does not
            // start a drag. The selected row then opens into the currently active folder.
            bMousePressed = false;
            int nFolder = IP.GetActiveFolder();
            OpenFolder(nFolder);
        }


        private void grdViewerStudySeries_MouseUp(object sender, MouseEventArgs e)
        {
            bMousePressed = false;
        }

        private bool bMousePressed = false;
        private void grdViewerStudySeries_MouseMove(object sender, MouseEventArgs e)
        {
            // Any move while the left button is held below the header starts the drag, unless a
            // drag is already running.
            if (bMousePressed && !bIsAlreadyInDragMode) grdViewerStudySeries_StartDrag(null, null);
        }

        private void grdViewerStudySeries_MouseDown(object sender, MouseEventArgs e)
        {
            // Only a left press below the displayed header row arms a drag, so header clicks never
            // start one.
            if (e.Button == System.Windows.Forms.MouseButtons.Left
                && e.Y > grdViewerStudySeries.Rows[0].HeightDisplay) bMousePressed = true;
        }


        // gleichzeitige Ausführung verhindern
        private bool bIsAlreadyInDragMode = false;
        private void grdViewerStudySeries_StartDrag(object sender, DragEventArgs e)
        {
            // Also subscribed as the grid's own StartDrag event, but it acts only when a press is
            // armed and no drag is running. The press flag is cleared first, so further mouse
            // moves cannot re-enter.
            if (bMousePressed && !bIsAlreadyInDragMode)
            {
                bMousePressed = false;
                try
                {
                    bIsAlreadyInDragMode = true;

                    // IP.Drag returns a folder index, and only a value of 0 or more opens the
                    // grid's current row there. bIsAlreadyInDragMode is reset in finally even if
                    // Drag throws.
                    int iFolder = IP.Drag();
                    if (iFolder >= 0)
                    {
                        OpenFolder(iFolder);
                    }
                }
                catch (Exception ex)
                {
                    Programm.Log(ex.ToString());
                }
                finally
                {
                    bIsAlreadyInDragMode = false;
                }
            }
        }

        /// <summary>
        /// Die Spalte mit dem Studieninhalt wird dynamisch auf die volle Breite gezogen.
        /// </summary>
        private void grdViewerStudySeries_SizeChanged(object sender, EventArgs e)
        {
            // DatExa gets what is left of the client width after SerNr, PreViewImage and a fixed
            // 24. For example, a width of 278 with SerNr 40 and PreViewImage 60 gives 278 - 40 -
            // 60 - 24 = 154.
            int iStudienColInhaltWidth = grdViewerStudySeries.ClientSize.Width - grdViewerStudySeries.Cols["SerNr"].Width - grdViewerStudySeries.Cols["PreViewImage"].Width - 24;
            grdViewerStudySeries.Cols["DatExa"].Width = iStudienColInhaltWidth;
        }


        /// <summary>
        /// Markiert und demarkiert die Ordner im FlexGrid
        /// </summary>
        private void HighlightFoldersInGrid()
        {
            // List of all internal-db-ids contained in currently opened ImagePro folders
            // Dictionary<internal-study-serie-id, contained in active ImagePro folder>
            Dictionary<int, bool> lstContainedDBIDs = new Dictionary<int, bool>();

            // Maps every ID found in a folder with at least one image to whether any such folder
            // is the active one. Example: active folder 0 holds {5, 6} and folder 1 holds {6, 7};
            // this gives 5 → true, 6 → true and 7 → false.
            int iImageProFolders = IP.GetFolderCount();
            int iActiveFolder = IP.GetActiveFolder();

            for (int nFolder = 0; nFolder < iImageProFolders; nFolder++)
            {
                // Folders without images are skipped, so their folder data never marks a row.
                if (IP.GetImageCount(nFolder) > 0)
                {
                    int[] lstIDs4Folder = IP.GetFolderData(nFolder) ?? new int[0];

                    foreach (int iId in lstIDs4Folder)
                    {
                        if (lstContainedDBIDs.ContainsKey(iId))
                        {
                            // A true value is never reset to false, so an ID is Active as soon as
                            // the active folder holds it.
                            if (nFolder == iActiveFolder) lstContainedDBIDs[iId] = true;
                        }
                        else
                        {
                            lstContainedDBIDs.Add(iId, (nFolder == iActiveFolder));
                        }
                    }
                }
            }

            // The summary row at the end is always reset to the Default style.
            grdViewerStudySeries.Rows[grdViewerStudySeries.Rows.Count - 1].Style = grdViewerStudySeries.Styles["Default"]; // Dummy-Zeile am Ende nie markieren

            for (int nRow = 1; nRow < grdViewerStudySeries.Rows.Count - 1; nRow++)
            {
                // Each row is colored by its column 2 ID: Active if the map says true, Marked if
                // false, and Default if absent. Missing user data counts as ID 0. A study opened
                // as a whole marks its study row and all its series rows, while a single series
                // marks only its own row.
                int iInternID = grdViewerStudySeries.GetUserData(nRow, 2) == null ? 0 : (int)grdViewerStudySeries.GetUserData(nRow, 2);

                if (!lstContainedDBIDs.ContainsKey(iInternID))
                    grdViewerStudySeries.Rows[nRow].Style = grdViewerStudySeries.Styles["Default"];
                else if (lstContainedDBIDs[iInternID])
                    grdViewerStudySeries.Rows[nRow].Style = grdViewerStudySeries.Styles["Active"];
                else if (!lstContainedDBIDs[iInternID])
                    grdViewerStudySeries.Rows[nRow].Style = grdViewerStudySeries.Styles["Marked"];
            }
        }

        /// <summary>
        /// löscht die Datenzeilen des Grids und bricht alle Vorschaubild-Aufträge ab
        /// </summary>
        private void ClearGrid()
        {
            // init Datarows
            if (grdViewerStudySeries.Rows.Count > 1) grdViewerStudySeries.Rows.RemoveRange(1, grdViewerStudySeries.Rows.Count - 1);

            // Queued thumbnail orders are dropped because their row indexes no longer fit. The
            // verify ID check in objImageLoader_ImageIsReady catches any image that still arrives.
            objImageLoader.CancelAllOrders();
        }


        /// <summary>
        /// Füllt das Grid mit den Studien und Serien des Patienten
        /// </summary>
        /// <param name="_pat"></param>
        private void DisplayGrid(DcmPatient _pat)
        {
            try
            {
                // For each study it adds a node row (DcmStudy in column 0, study ID in column 2),
                // followed by its series rows (DcmSeries in column 1, series ID in column 2,
                // verify ID in PreViewImage). A summary node row is added last. Any exception is
                // logged, which can leave a partly filled grid.
                ClearGrid();

                grdViewerStudySeries.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.RestrictCols;

                foreach (DcmStudy stud in _pat.Studies)
                {
                    Row rowStudy = grdViewerStudySeries.Rows.Add();
                    rowStudy.IsNode = true;
                    rowStudy["Col0"] = stud.StudyUID;
                    rowStudy["DatExa"] = stud.StudyDate.ToShortDateString() + ": " +
                                         stud.StudyDescription;
                    grdViewerStudySeries.SetUserData(rowStudy.Index, 0, stud);
                    grdViewerStudySeries.SetUserData(rowStudy.Index, 2, stud.InternalUID);
                    rowStudy.AllowMerging = true;

                    // Sums the image counts of the study's series for the study row's SerNr cell.
                    // For example, series with 20 and 35 images give "55".
                    int sernr = 0;
                    foreach (DcmSeries serie in stud.Series)
                    {
                        Row rowSerie = grdViewerStudySeries.Rows.Add();
                        rowSerie["Col0"] = serie.SeriesUID;
                        grdViewerStudySeries.SetUserData(rowSerie.Index, 1, serie);
                        grdViewerStudySeries.SetUserData(rowSerie.Index, 2, serie.InternalUID);
                        rowSerie["DatExa"] = "  " + serie.SeriesNumber + " " +
                                                 serie.SeriesText;
                        rowSerie["SerNr"] = serie.Images.Count.ToString();
                        sernr += serie.Images.Count;
                        
                        // RandomID zu den Bildern dazuverdrahten
                        int iIpImageLoaderObjektId = RandomGenerator.Next();

                        grdViewerStudySeries.SetUserData(rowSerie.Index, grdViewerStudySeries.Cols["PreViewImage"].Index, iIpImageLoaderObjektId);

                        Programm.Log("Erzeuge Bild für Serie " + serie.SeriesUID);
                        // The row index serves as the order code, and the thumbnail is requested
                        // at 50×50.
                        objImageLoader.AddNewOrder(rowSerie.Index, serie.GetThumbnail(50, 50), iIpImageLoaderObjektId);
                        rowSerie.AllowMerging = true;
                    }

                    rowStudy["SerNr"] = sernr.ToString();
                    rowStudy.IsNode = true; // absteigenden Baum aufmachen
                    rowStudy.Node.Expanded = true; // Aufklappen                    
                }

                // For example, 2 studies give "2 Studie(n)" in four cells. With RestrictCols
                // merging allowed, those identical cells can merge into one.
                string strInfo = string.Format("{0} Studie(n)", _pat.Studies.Count);
                Row row = grdViewerStudySeries.Rows.Add();
                row.IsNode = true;
                row.Node.Level = 0;
                row["Col0"] = strInfo;
                row["DatExa"] = strInfo;
                row["SerNr"] = strInfo;
                row["PatID"] = strInfo;
                row.AllowMerging = true;

            }
            catch (Exception ex)
            {
                Programm.Log(ex.ToString());
            }
        }


        /// <summary>
        /// öffnet aufgrund des Doppelklick-Events einen neuen ImagePro-Ordner mit den Referenzwerten
        /// des zuvor angeklickten Gridsegments
        /// </summary>
        /// <param name="nFolder"></param>
        private void OpenFolder(int nFolder)
        {
            // Row 0 is the header and the last row is the summary, so both are ignored.
            if (grdViewerStudySeries.Row < 1) return; // Kopfbereich

            if (grdViewerStudySeries.Row == grdViewerStudySeries.Rows.Count - 1) return; // Letzte Zeile im Grid enthält nur einen Dummy-Value (also nicht anklickbar)


            if (grdViewerStudySeries.Rows[grdViewerStudySeries.Row].IsNode) // Studie
            {
                // A study row opens all its files under an ID list of the study ID followed by its
                // series IDs, titled with the study description.
                DcmStudy _oData = (DcmStudy)grdViewerStudySeries.GetUserData(grdViewerStudySeries.Row, 0);

                if (_oData != null) // Mehrstudien-Ordner öffnen:
                {
                    List<int> lstFolderContent = new List<int>();
                    lstFolderContent.Add(_oData.InternalUID);
                    lstFolderContent.AddRange(_oData.GetIDsOfSeries());
                    OpenFileFolder(nFolder, _oData.GetFiles(), lstFolderContent.ToArray(), _oData.StudyDescription);                    
                }
            }
            else // Serie öffnen
            {
                // A series row opens only its own files under its single ID, titled "study
                // description, series text".
                DcmSeries serie = (DcmSeries)grdViewerStudySeries.GetUserData(grdViewerStudySeries.Row, 1);

                if (serie != null)
                {
                    OpenFileFolder(nFolder, serie.GetFiles(), new int[] { serie.InternalUID }, serie.study.StudyDescription + ", " + serie.SeriesText);
                }
            }

        }


        /// <summary>
        /// Lädt bel. Dateien in einen ImagePro-Ordner.
        /// </summary>
        /// <param name="nFolder"></param>
        /// <param name="strFiles"></param>
        private void OpenFileFolder(int nFolder, string strFiles, int[] lstData, string strTitle)
        {
            // Must be set before IP.OpenFileFolder, so that objIpEventHandler_OnipFolderOpen finds
            // the list when the viewer reports the opened folder.
            arrNextFolderData = lstData;

            IP.OpenFileFolder(nFolder, strFiles, strTitle);
            // Rows are re-colored right away, and again when the viewer reports the folder loaded.
            HighlightFoldersInGrid();
        }

        private void btnBefund_Click(object sender, EventArgs e)
        {
            // The same action as F1 in Ready, which calls this handler only while the button is
            // visible.
            _objLgReport.ShowReports();
        }

        private void button1_Click(object sender, EventArgs e)
        {
            new ReflectionExplorer
            {
                ObjectToExplore = this
            }
            .ShowDialog();
        }

        private void btnEnd_Click(object sender, EventArgs e)
        {
            // Uses the same guarded shutdown as the terminate and dictation-done events.
            StopImagePro();
        }
    }
}
