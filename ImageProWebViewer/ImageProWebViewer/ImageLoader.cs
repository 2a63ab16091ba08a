/*
 * Downloads images in the background. Callers queue orders of code, URL and verify value, and one
 * BackgroundWorker loop takes them in FIFO order, fetches each URL into a Bitmap and hands it back
 * through ReportProgress. ImageIsReady is raised from the ProgressChanged handler, which
 * BackgroundWorker marshals to the thread that started it when that thread has a synchronization
 * context, such as a Windows Forms UI thread. StartWorker must be called before any order is
 * processed.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Net;
using System.Threading;
using System.Windows.Forms;

namespace ImageProWebViewer
{
    class ImageLoader
    {
        /// <summary>
        /// iCode and iVerifyID come back unchanged from AddNewOrder; objImage is null when the
        /// download or decoding failed.
        /// </summary>
        public delegate void ImageReadyDelegate(int iCode, Bitmap objImage, int iVerifyID);

        public event ImageReadyDelegate ImageIsReady;

        struct structImageOrder
        {
            public string strURL;
            public int iCode;
            public int Verify;
            public System.Drawing.Bitmap objImage;
        }

        /// <summary>
        /// Shared by callers and the worker thread and locked on itself.
        /// </summary>
        private Queue<structImageOrder> queOrders;
        BackgroundWorker objBackgroundWorker;

        public ImageLoader()
        {
            queOrders = new Queue<structImageOrder>();

            objBackgroundWorker = new System.ComponentModel.BackgroundWorker();

            objBackgroundWorker.WorkerReportsProgress = true;
            objBackgroundWorker.WorkerSupportsCancellation = true;
            objBackgroundWorker.DoWork += new System.ComponentModel.DoWorkEventHandler(objBackgroundWorker_DoWork);
            objBackgroundWorker.ProgressChanged += new System.ComponentModel.ProgressChangedEventHandler(objBackgroundWorker_ProgressChanged);
        }

        public void StartWorker()
        {
            // RunWorkerAsync throws if the worker is already running, so this is called once per
            // run.
            objBackgroundWorker.RunWorkerAsync();
        }

        public void StopWorker()
        {
            // Only requests cancellation; the loop sees it at the top of its next pass, after any
            // download in progress has finished.
            objBackgroundWorker.CancelAsync();
        }

        public void AddNewOrder(int iCodeParam, string strURLParam, int iVerifyParam)
        {
            try
            {
                structImageOrder item = new structImageOrder();

                item.iCode = iCodeParam;
                item.strURL = strURLParam;
                item.Verify = iVerifyParam;
                
                // The worker thread takes orders from the same queue, so they take turns on it.
                lock (queOrders) queOrders.Enqueue(item);
            }
            catch (Exception ex)
            {
                Programm.Log(ex.ToString());
            }
        }

        public void CancelAllOrders()
        {
            try
            {
                // Drops pending orders only; an order the worker has already taken is still
                // downloaded and reported.
                lock (queOrders) queOrders.Clear();
            }
            catch (Exception ex)
            {
                Programm.Log(ex.ToString());
            }
        }

        /// <summary>
        /// Herzstück der Klasse (Der Worker Thread)
        /// </summary>
        void objBackgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                while (!(objBackgroundWorker.CancellationPending))
                {
                    structImageOrder item = new structImageOrder();
                    bool bOrder;
                    lock (queOrders)
                    {
                        bOrder = queOrders.Count > 0;
                        // The count check and Dequeue share one lock, so another thread cannot
                        // empty the queue in between.
                        if (bOrder) item = queOrders.Dequeue();
                    }
                    if (bOrder)
                    {
                        item.objImage = GetImage(item.strURL);

                        // The whole order travels as UserState and iCode as the progress argument;
                        // the handler reads every value back from the struct.
                        objBackgroundWorker.ReportProgress(item.iCode , item);
                      
                    }

                    // Sleeps 100 ms only when the queue is empty, so queued orders run back to
                    // back while an idle loop polls about ten times a second.
                    if (queOrders.Count == 0) Thread.Sleep(100);
                }
            }
            catch(Exception ex)
            {
                // Any exception escaping the loop ends the worker; it is only logged.
                Programm.Log(ex.ToString());
            }
        }
        
        /// <summary>
        /// Wird aufgerufen, wenn ein neues Bild verfügbar ist
        /// </summary>
        void objBackgroundWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            structImageOrder item = (structImageOrder) e.UserState;

            if(ImageIsReady != null) ImageIsReady(item.iCode , item.objImage , item.Verify);
        }

        /// <summary>
        /// Holt ein Bild aus dem Netz
        /// </summary>
        private Bitmap GetImage(string strURL)
        {
            Bitmap retval = null;

            try
            {
                using (WebClient wc = new WebClient())
                {
                    // Any network or decoding failure is caught below and leaves retval null.
                    Byte[] data = wc.DownloadData(strURL);
                    MemoryStream st = new MemoryStream(data);
                    // A bitmap needs its stream as long as it lives, so the copy is returned.
                    using (Bitmap objStreamImage = new Bitmap(st)) retval = new Bitmap(objStreamImage);
                    st.Close();
                    st.Dispose();
                }
            } 
            catch(Exception ex)
            {
                Programm.Log(ex.ToString());
            }

            return retval;
        }
    }
} // end namespace
