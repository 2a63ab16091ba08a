/*
 * Keeps a list of report URLs: AddReport and FindReports change the list and then raise
 * FindReportsDone, and ShowReports opens a modal UIReport that is given this object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace ImageProWebViewer
{
  public class lgReport
  {
    private ImageProWebViewer.Befund.UIReport _objUI;
    private List<string> _reports;
    private string _Path;

    public event EventHandler FindReportsDone;

    public bool FoundReports
    {
      // The list is created in the constructor, so these members never see null.
      get { return _reports.Count > 0; }
    }

    public int ReportsCount
    {
      get { return _reports.Count; }
    }

    public string this[int iIndex]
    {
      get { return _reports[iIndex]; }
    }

    public lgReport(string Path)
    {
      _Path = Path;
      _reports = new List<string>();
      _objUI = null;
    }

    public void AddReport(string strReportURL)
    {
      Programm.Log("Try to Add Reporturl: " + strReportURL);
      try
      {
        // Empty strings, strings starting with '{' and duplicates are not added.
        if (!string.IsNullOrEmpty(strReportURL))
          if (!strReportURL.StartsWith("{"))
            if (!_reports.Contains(strReportURL))
              _reports.Add(strReportURL);
      }
      catch (Exception)
      {
      }

      // Raised on every call, even when nothing was added.
      if (FindReportsDone != null)
        FindReportsDone(this, EventArgs.Empty);
    }

    public void FindReports()
    {
      try
      {
          // Replaces the list with an empty one, so all URLs collected so far are dropped.
          _reports = new List<string>();
      }
      catch (Exception)
      {
      }

      if (FindReportsDone != null)
        FindReportsDone(this, EventArgs.Empty);
    }

    public void ShowReports()
    {
      if (_objUI == null)
      {
        // A dialog shown modally is only hidden when it closes, so it is disposed here.
        using (_objUI = new ImageProWebViewer.Befund.UIReport())
        {
          _objUI.ReportsClass = this;
          _objUI.FormClosed += new FormClosedEventHandler(_objUI_FormClosed);
          _objUI.ShowDialog();
        }
      }
      else
      {
        _objUI.ShowDialog();
      }
    }

    /// <summary>
    /// Clearing the field lets the next ShowReports build a new dialog.
    /// </summary>
    void _objUI_FormClosed(object sender, FormClosedEventArgs e)
    {
      _objUI = null;
    }


  }
}
