/*
 * Downloads one file by FTP into a local folder, which defaults to the application's startup
 * directory. Download builds the remote path from url and fileName, gets a response from
 * GetFtpResponse, and copies the stream to a local file of the same name. Both methods share
 * retryCount. The first failure in either one waits two seconds and restarts Download from the
 * beginning. Any later failure shows the error in a message box instead.
 */
using System;

using System.Windows.Forms;
using System.Net;
using System.IO;
using System.Threading;

namespace Publics
{
  public class Download_FTP
  {
    private string url;
    private string fileName;
    private string localPath;
    /// <summary>
    /// Never reset, so an instance retries at most once over its whole life; a later Download call
    /// after a retry gets no retry.
    /// </summary>
    private int retryCount;

    public Download_FTP()
    {
      url = "";
      fileName = "";
      localPath = Application.StartupPath;
      retryCount = 0;
      url = StringTable.StringLookup.pIFxCpRCA9(23970);
      fileName = StringTable.StringLookup.pIFxCpRCA9(24020);
    }

    public Download_FTP(string url, string fileName)
    {
      this.url = "";
      this.fileName = "";
      localPath = Application.StartupPath;
      retryCount = 0;
      this.url = url;
      this.fileName = fileName;
    }

    private FtpWebResponse GetFtpResponse(string path)
    {
      FtpWebResponse response = null;
      try
      {
        FtpWebRequest request = (FtpWebRequest)WebRequest.Create(new Uri(StringTable.StringLookup.pIFxCpRCA9(24052) + path));
        request.Credentials = new NetworkCredential(StringTable.StringLookup.pIFxCpRCA9(24068), StringTable.StringLookup.pIFxCpRCA9(24092));
        request.Method = StringTable.StringLookup.pIFxCpRCA9(24116);
        request.UseBinary = true;
        // Active mode: the server opens the data connection back to this machine.
        request.UsePassive = false;
        response = (FtpWebResponse)request.GetResponse();
      }
      catch (Exception ex)
      {
        if (retryCount == 0)
        {
          retryCount++;
          Thread.Sleep(2000);
          // The retry runs the whole download itself, and this method then returns null, so the
          // outer Download returns at once.
          Download();
        }
        else
        {
          MessageBox.Show(ex.Message);
        }
      }
      return response;
    }

    public void Download()
    {
      FtpWebResponse response = null;
      Stream responseStream = null;
      FileStream fileStream = null;
      response = GetFtpResponse(url + StringTable.StringLookup.pIFxCpRCA9(24128) + fileName);
      if (response == null)
      {
        return;
      }
      try
      {
        try
        {
          responseStream = response.GetResponseStream();
          // FileMode.Create truncates an existing file, so a retry restarts the file from empty.
          fileStream = new FileStream(localPath + StringTable.StringLookup.pIFxCpRCA9(24134) + fileName, FileMode.Create);
          int bufferSize = 2048;
          int readCount;
          byte[] buffer = new byte[bufferSize];
          readCount = responseStream.Read(buffer, 0, bufferSize);
          while (readCount > 0)
          {
            fileStream.Write(buffer, 0, readCount);
            readCount = responseStream.Read(buffer, 0, bufferSize);
          }
        }
        catch (Exception ex)
        {
          if (retryCount == 0)
          {
            retryCount++;
            // Closed before the retry so the recursive call can reopen the same file.
            if (fileStream != null)
            {
              fileStream.Close();
            }
            Thread.Sleep(2000);
            Download();
          }
          else
          {
            MessageBox.Show(ex.Message);
          }
        }
      }
      finally
      {
        response.Close();
        if (responseStream != null)
        {
          responseStream.Close();
        }
        if (fileStream != null)
        {
          fileStream.Close();
        }
      }
    }
  }
}
